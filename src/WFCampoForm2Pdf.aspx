<%@ Page Inherits="WFCampoForm2Pdf" AutoEventWireup="false" %>
<div id="mydiv" runat="server"></div>
