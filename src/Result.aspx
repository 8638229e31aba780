<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Result.aspx.vb" Inherits="Result" %>

<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <meta charset="utf-8" />
    <title>Result</title>
    <link href="Css/LC.css?version=1.0" rel="stylesheet" />
</head>
<body>
    <div class="container">
        <div id="divResult" runat="server" class="result-message"></div>
    </div>
</body>
</html>
