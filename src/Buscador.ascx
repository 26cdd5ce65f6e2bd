<%@ Control AutoEventWireup="false" Inherits="DataFinder.Buscador" %>
<script type="text/javascript">
    function BuscadorClick(e, boton) {
        if ((e.keyCode || e.which) != 13) return true;
        document.getElementById(boton).click();
        return false;
    }
</script>
<asp:ScriptManager ID="smScript" runat="server" />
<asp:UpdatePanel ID="pnlBuscador" runat="server">
    <ContentTemplate>
        <asp:Label ID="lblTitulo" runat="server" Font-Bold="true" />
        <asp:Panel ID="pnlBuscadorFiltros" runat="server">
            <asp:Label ID="lblEtiquetaBuscar" runat="server" Text="Buscar:" AssociatedControlID="txtBuscar" />
            <asp:TextBox ID="txtBuscar" runat="server" />
            <asp:ImageButton ID="imgBuscar" runat="server" AlternateText="Buscar" ImageUrl="~/Imagenes/buscar.gif" />
        </asp:Panel>
        <asp:MultiView ID="mtvBuscador" runat="server" ActiveViewIndex="0">
            <asp:View ID="vBuscador" runat="server">
                <asp:GridView ID="grvBuscador" runat="server" AutoGenerateColumns="true">
                    <Columns>
                        <asp:ButtonField CommandName="SELECCIONAR" Text="Seleccionar" />
                    </Columns>
                    <SelectedRowStyle BackColor="#FFE08A" Font-Bold="true" />
                </asp:GridView>
            </asp:View>
            <asp:View ID="vSinResultados" runat="server">No se encontraron resultados.</asp:View>
            <asp:View ID="vError" runat="server">
                <asp:ListBox ID="lstMensajes" runat="server" Width="100%" />
            </asp:View>
        </asp:MultiView>
        <asp:DropDownList ID="ddlCantidadRegistros" runat="server" AutoPostBack="true">
            <asp:ListItem>10</asp:ListItem>
            <asp:ListItem>20</asp:ListItem>
            <asp:ListItem>50</asp:ListItem>
        </asp:DropDownList>
        <asp:DropDownList ID="ddlPaginas" runat="server" AutoPostBack="true">
            <asp:ListItem>1</asp:ListItem>
        </asp:DropDownList>
        <asp:Label ID="lblCantidadTotalPaginas" runat="server" Text="&nbsp; de 1 Páginas" />
        <asp:ImageButton ID="btnActualizar" runat="server" AlternateText="Actualizar" ImageUrl="~/Imagenes/actualizar.gif" />
        <asp:HiddenField ID="hddConsulta" runat="server" />
        <asp:HiddenField ID="hddOrderBy" runat="server" />
        <asp:HiddenField ID="hddTipoOrden" runat="server" />
        <asp:HiddenField ID="hddPagina" runat="server" Value="1" />
        <asp:HiddenField ID="hddCantidadRegistros" runat="server" Value="10" />
        <asp:HiddenField ID="hddTituloVisible" runat="server" Value="True" />
        <asp:HiddenField ID="hddRegistroSeleccionado" runat="server" Value="-1" />
    </ContentTemplate>
</asp:UpdatePanel>
