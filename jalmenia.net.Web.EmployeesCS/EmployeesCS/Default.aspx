<%@ Page Language="C#" AutoEventWireup="false" Inherits="jalmenia.net.Web.EmployeesCS._Default" %>
<html>
<head><title>jalmenia.net Employees (C#)</title></head>
<body>
</body>
</html>
