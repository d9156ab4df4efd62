<%@ Page Language="vb" AutoEventWireup="false" Inherits="jalmenia.net.Web.EmployeesVB.jalmenia.net.Web.EmployeesCS._Default" %>
<html>
<head><title>jalmenia.net Employees (VB)</title></head>
<body>
</body>
</html>
