<%@ Application Language="vb" Inherits="jalmenia.net.Web.EmployeesVB.jalmenia.net.Web.Global" %>
