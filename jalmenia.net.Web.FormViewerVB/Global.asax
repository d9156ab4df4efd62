<%@ Application Language="vb" Inherits="jalmenia.net.Web.FormViewerVB.jalmenia.net.Web.Global" %>
