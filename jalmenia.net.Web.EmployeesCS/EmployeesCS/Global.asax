<%@ Application Language="C#" Inherits="EmployeesCS.Global" %>
