-- The LCS database: where each customer code's own database is found.
create table CustomerCodes (
    CustCode varchar(20) primary key,
    ConnectString varchar(500),
    ILiveryWebServiceURL varchar(500)
);

insert into CustomerCodes (CustCode, ConnectString, ILiveryWebServiceURL) values ('LIMO1', 'Data Source=tcp:127.0.0.1,14330;Initial Catalog=LIMO1;User ID=site;Password=stand-in;Encrypt=false', '/Service.svc');
insert into CustomerCodes (CustCode, ConnectString, ILiveryWebServiceURL) values ('LIMO2', 'Data Source=tcp:127.0.0.1,14330;Initial Catalog=LIMO1;User ID=site;Password=stand-in;Encrypt=false', '');
