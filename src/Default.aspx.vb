''' <summary>
''' Página de ejemplo que aloja el Buscador sobre la consulta de ventas
''' </summary>
Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The query file, order and title are set and bound only on the first request; on postbacks
    ''' this handler leaves the finder as it is.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            fndVentas.Consulta = "Ventas.sql"
            fndVentas.OrderBy = "Fecha"
            fndVentas.TipoOrden = "DESC"
            fndVentas.Titulo = "Ventas"
            fndVentas.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Binds what the finder returns for its selected row to a second grid, which the tests read
    ''' back cell by cell.
    ''' </summary>
    Protected Sub btnFilaSeleccionada_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilaSeleccionada.Click
        grvFilaSeleccionada.DataSource = fndVentas.FilaSeleccionada()
        grvFilaSeleccionada.DataBind()
    End Sub

End Class
