<%@ Page AutoEventWireup="false" %>
<%@ Register TagPrefix="df" TagName="Buscador" Src="~/Buscador.ascx" %>
<!-- Test page: hosts the control with no OrderBy -->
<html><body><form id="frmSinOrden" runat="server"><df:Buscador ID="fndVentas" runat="server" /></form></body></html>
