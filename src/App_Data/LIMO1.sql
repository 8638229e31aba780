-- A customer's database, with a small seed.
create table Settings (
    Name varchar(50) primary key,
    Value varchar(200)
);

create table Country (
    Code varchar(3) primary key,
    Name varchar(100),
    GroundPayCountry varchar(3)
);

create table customer (
    customerid int primary key,
    first_name varchar(50),
    last_name varchar(50),
    ContactName varchar(100),
    company varchar(100),
    email varchar(100),
    address2 varchar(100),
    city varchar(50),
    State varchar(20),
    Zip varchar(20),
    country varchar(50)
);

create table Reservations (
    TripID int primary key,
    CustomerID int,
    OwnerID int,
    TotalDue money
);

create table ResDetailLine (
    TripID int,
    LineNo int,
    PickUpDate datetime,
    CustomerAcct varchar(50),
    AcctName varchar(100),
    Card_ExpDt datetime,
    Card_Street varchar(100),
    Card_Zip varchar(20),
    PayMethod int
);

create table ResDetailExtension (
    TripID int primary key,
    EncryptedCCData varchar(200),
    GroundPay_CountryCode varchar(3),
    AddCardFromMail varchar(1)
);

create table iDataCustomerReq (
    InvoiceNumReq varchar(50) primary key,
    Status int,
    SentDate datetime,
    HandledDate datetime
);

create table CustAcctHist (
    AcctHistKey int identity(1,1) primary key,
    TripID varchar(20),
    CustomerID varchar(20),
    Company varchar(100),
    AcctName varchar(100),
    CustomerAcct varchar(50),
    Card_ExpDt datetime,
    Card_Street varchar(100),
    Card_zip varchar(20),
    PayMethod int,
    Token varchar(200),
    TicketDate datetime,
    InvoiceNumReq varchar(50),
    GroundPay_CountryCode varchar(3)
);

create table CreditCardHolderUsedForBillingAccount (
    ID int identity(1,1) primary key,
    BillingAccountID varchar(50),
    AcctName varchar(100),
    CustomerAcct varchar(50),
    Card_ExpDt datetime,
    Card_Street varchar(100),
    Card_zip varchar(20),
    PayMethod int,
    Token varchar(200),
    TicketDate datetime,
    InvoiceNumReq varchar(50),
    GroundPay_CountryCode varchar(3)
);

create table EventLog (
    EventLogID int identity(1,1) primary key,
    DateTimeStamp datetime,
    OperatorID varchar(20),
    TripID varchar(20),
    Category varchar(50),
    FromData varchar(1000),
    ToData varchar(1000)
);

insert into Settings (Name, Value) values ('ExpireInHour', '48');
insert into Settings (Name, Value) values ('DefaultCountry', 'US');

insert into Country (Code, Name, GroundPayCountry) values ('US', 'United States', 'USA');
insert into Country (Code, Name, GroundPayCountry) values ('CA', 'Canada', 'CAN');
insert into Country (Code, Name, GroundPayCountry) values ('GB', 'United Kingdom', 'GBR');
insert into Country (Code, Name, GroundPayCountry) values ('MX', 'Mexico', 'MEX');

insert into customer (customerid, first_name, last_name, ContactName, company, email, address2, city, State, Zip, country) values (1001, 'John', 'Smith', 'Jane Smith', 'Smith Travel', 'john@example.com', '12 Park Ave', 'New York', 'NY', '10001', 'US');
insert into customer (customerid, first_name, last_name, ContactName, company, email, address2, city, State, Zip, country) values (1002, 'Maria', 'Lopez', '', 'Lopez Events', 'maria@example.com', '400 King St', 'Toronto', 'ON', 'M5V1K4', 'Canada');

insert into Reservations (TripID, CustomerID, OwnerID, TotalDue) values (5001, 1001, 7, 125.5);
insert into Reservations (TripID, CustomerID, OwnerID, TotalDue) values (5002, 1002, 8, 89.99);
insert into Reservations (TripID, CustomerID, OwnerID, TotalDue) values (5003, 1001, 7, 300);

insert into ResDetailLine (TripID, LineNo, PickUpDate, CustomerAcct, AcctName, Card_ExpDt, Card_Street, Card_Zip, PayMethod) values (5001, 0, '2027-01-15 09:30:00', '4111XXX1111', 'John Smith', '2027-05-31 00:00:00', '12 Park Ave', '10001', 3);
insert into ResDetailLine (TripID, LineNo, PickUpDate, CustomerAcct, AcctName, Card_ExpDt, Card_Street, Card_Zip, PayMethod) values (5002, 0, '2027-02-01 18:00:00', '', '', null, '', '', 0);
insert into ResDetailLine (TripID, LineNo, PickUpDate, CustomerAcct, AcctName, Card_ExpDt, Card_Street, Card_Zip, PayMethod) values (5003, 0, '2027-03-10 07:15:00', '', '', null, '', '', 0);

insert into ResDetailExtension (TripID, EncryptedCCData, GroundPay_CountryCode, AddCardFromMail) values (5001, '', '', '0');

insert into iDataCustomerReq (InvoiceNumReq, Status, SentDate) values ('REQ-100', 0, '2026-12-01 10:00:00');
insert into iDataCustomerReq (InvoiceNumReq, Status, SentDate) values ('REQ-101', 0, '2026-12-01 10:00:00');
insert into iDataCustomerReq (InvoiceNumReq, Status, SentDate) values ('REQ-200', 1, '2026-12-01 10:00:00');
insert into iDataCustomerReq (InvoiceNumReq, Status, SentDate) values ('REQ-400', 4, '2026-12-01 10:00:00');

insert into CustAcctHist (TripID, CustomerID, Company, AcctName, CustomerAcct, Card_ExpDt, Card_Street, Card_zip, PayMethod, Token, TicketDate, InvoiceNumReq, GroundPay_CountryCode) values ('5001', '1001', '', 'John Smith', '4111XXX1111', '2027-05-31 00:00:00', '12 Park Ave', '10001', 3, '4111seedtoken1111', '2026-11-01 00:00:00', '', 'USA');
insert into CustAcctHist (TripID, CustomerID, Company, AcctName, CustomerAcct, Card_ExpDt, Card_Street, Card_zip, PayMethod, Token, TicketDate, InvoiceNumReq, GroundPay_CountryCode) values ('', '', 'Acme Corp', 'Acme Billing', '5555XXX4444', '2028-08-31 00:00:00', '9 Dock Rd', '60601', 2, '5555seedtoken4444', '2026-11-01 00:00:00', '', '');

insert into CreditCardHolderUsedForBillingAccount (BillingAccountID, AcctName, CustomerAcct, Card_ExpDt, Card_Street, Card_zip, PayMethod, Token, TicketDate, InvoiceNumReq, GroundPay_CountryCode) values ('BA-100', 'Ann Billing', '3782XXX0005', '2029-02-28 00:00:00', '1 Ledger Way', '94105', 1, '3782seedtoken0005', '2026-11-01 00:00:00', '', 'CAN');
