<%@ Page Language="vb" AutoEventWireup="false" Inherits="jalmenia.net.Web.FormViewerVB.jalmenia.net.Web._Default" %>
<html>
<head>
<title>jalmenia.net Form Viewer</title>
<style type="text/css">
  body { font-family: Arial, sans-serif; font-size: 10pt; }
  .RootNode { font-weight: bold; }
  .TreeNode { font-weight: normal; margin-left: 16px; }
</style>
<script type="text/javascript">
// Points the WebLoader object and embed at another form of the project, with that form's size.
function UpdateWebLoader(formFullName, width, height) {
  var loader = document.getElementById('WebLoader');
  var embed = loader.getElementsByTagName('embed')[0];
  var movie = embed.getAttribute('src').replace(/([?&]formName=)[^&]*/, '$1' + encodeURIComponent(formFullName));
  var params = loader.getElementsByTagName('param');
  for (var i = 0; i < params.length; i++) {
    if (params[i].getAttribute('name') == 'movie') params[i].setAttribute('value', movie);
  }
  embed.setAttribute('src', movie);
  loader.setAttribute('width', width);
  loader.setAttribute('height', height);
  embed.setAttribute('width', width);
  embed.setAttribute('height', height);
  // A new node makes the player load the new movie.
  loader.parentNode.replaceChild(loader.cloneNode(true), loader);
}
</script>
</head>
<body>
<form runat="server">
<asp:Label id="lblHeader" runat="server" Font-Size="14pt" Font-Bold="true" Text="jalmenia.net Form Viewer" />
<asp:Table id="tblMain" runat="server" CellPadding="4" />
</form>
</body>
</html>
