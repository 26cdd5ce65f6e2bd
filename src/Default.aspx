<%@ Page AutoEventWireup="false" Inherits="DataFinder._Default" %>
<%@ Register TagPrefix="df" TagName="Buscador" Src="~/Buscador.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>DataFinder</title></head>
<body>
    <form id="frmEjemplo" runat="server">
        <df:Buscador ID="fndVentas" runat="server" />
        <asp:Button ID="btnFilaSeleccionada" runat="server" Text="Fila seleccionada" />
        <asp:GridView ID="grvFilaSeleccionada" runat="server" />
    </form>
</body>
</html>
