<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="FullsteamPay.aspx.vb" Inherits="FullsteamPay" %>
