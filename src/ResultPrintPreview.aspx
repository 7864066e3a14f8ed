<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="ResultPrintPreview.aspx.vb" Inherits="ResultPrintPreview" EnableViewState="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Sample list</title>
</head>
<body>
    <div id="divSamples" runat="server"></div>
</body>
</html>
