<%@ WebService Language="vb" Class="jalmenia.net.Web.FormViewerVB.jalmenia.net.Web.FormServer" %>
