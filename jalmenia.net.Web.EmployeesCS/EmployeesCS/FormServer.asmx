<%@ WebService Language="C#" Class="jalmenia.net.Web.FormServer" %>
