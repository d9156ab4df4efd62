<%@ WebService Language="vb" Class="jalmenia.net.Web.EmployeesVB.jalmenia.net.Web.FormServer" %>
