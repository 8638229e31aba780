<%@ Application Language="VB" Inherits="GlobalApplication" %>
