<%@ Page Inherits="WFMensaje" AutoEventWireup="false" %>
