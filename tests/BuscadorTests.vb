Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One test a job, through the example page served as a browser uses it.
Public Class BuscadorTests

    <Fact>
    Public Sub MuestraTituloYPrimeraPagina()
        Dim lPagina As New Navegador()
        Assert.Contains(">Ventas</span>", lPagina.Html)
        ' Thirty sale rows at the default 10 per page make 3 pages.
        Assert.Contains("de 3 Páginas", lPagina.Html)
        Assert.Equal(10, lPagina.Filas().Count)
        Assert.Empty(lPagina.Mensajes())
        ' Posting the hidden flag as False makes the next render leave the title label out
        ' entirely.
        lPagina.Enviar("fndVentas$hddTituloVisible", "False")
        Assert.DoesNotContain("fndVentas_lblTitulo", lPagina.Html)
    End Sub

    <Fact>
    Public Sub BuscaPorNombre()
        Assert.Equal("2,1", New Navegador().Buscar("Pérez").Ids())
        ' Also with no rows bound before the search: the page was loaded while its query file was away.
        Dim lArchivo = Path.Combine(Environment.GetEnvironmentVariable("DATAFINDER_SITE"), "Consultas", "Ventas.sql")
        ' The query file is moved away before the first GET so the page loads with nothing bound.
        ' It is put back in Finally before the search, so the search itself must read the file and
        ' still find rows 2 and 1.
        File.Move(lArchivo, lArchivo & ".bak")
        Dim lPagina As Navegador
        Try
            lPagina = New Navegador()
        Finally
            File.Move(lArchivo & ".bak", lArchivo)
        End Try
        Assert.Equal("2,1", lPagina.Buscar("Pérez").Ids())
    End Sub

    <Fact>
    Public Sub PaginaConOtraCantidadYOtraPagina()
        ' Naming the drop-down in __EVENTTARGET is what the browser's postback script sends, so
        ' ASP.NET raises the list's change event.
        Dim lPagina = New Navegador().Enviar("__EVENTTARGET", "fndVentas$ddlCantidadRegistros", "fndVentas$ddlCantidadRegistros", "20")
        Assert.Equal(20, lPagina.Filas().Count)
        Assert.Contains("de 2 Páginas", lPagina.Html)
        lPagina.Enviar("__EVENTTARGET", "fndVentas$ddlPaginas", "fndVentas$ddlPaginas", "2")
        ' Rows come newest first, so with 20 per page the second page holds Ids 10 down to 1.
        Assert.Equal("10,9,8,7,6,5,4,3,2,1", lPagina.Ids())
    End Sub

    <Fact>
    Public Sub OrdenaPorOrderByYTipoOrden()
        ' With Fecha DESC set by the page, the first page shows Ids 30 down to 21.
        Assert.Equal("30,29,28,27,26,25,24,23,22,21", New Navegador().Ids())
    End Sub

    <Fact>
    Public Sub ActualizarVuelveABuscar()
        Dim lPagina = New Navegador().Enviar("fndVentas$txtBuscar", "Pérez")
        ' Typing alone does not filter; only the refresh button reruns the search with the typed
        ' text, cutting 10 rows to 2.
        Assert.Equal(10, lPagina.Filas().Count)
        Assert.Equal("2,1", lPagina.Clic("fndVentas$btnActualizar").Ids())
    End Sub

    <Fact>
    Public Sub SeleccionaUnaFila()
        Dim lPagina = New Navegador().Buscar("Pérez Distribuciones")
        ' The row command argument SELECCIONAR$2 ends up in the hidden field as 2, and the row
        ' whose link carries that argument is drawn in the highlight colour.
        lPagina.Enviar("__EVENTTARGET", "fndVentas$grvBuscador", "__EVENTARGUMENT", "SELECCIONAR$2")
        Assert.Equal("2", lPagina.Valor("fndVentas$hddRegistroSeleccionado"))
        Assert.Matches("#FFE08A[^>]*>\s*<td><a [^>]*SELECCIONAR\$2", lPagina.Html)
        Dim lFila = lPagina.Enviar("btnFilaSeleccionada", "Fila seleccionada").Filas("grvFilaSeleccionada").Single()
        Assert.Equal({"1", "José Pérez", "Sevilla", "1500.5"}, lFila.Take(4))
    End Sub

    <Fact>
    Public Sub MuestraLosErrores()
        ' SinOrden.aspx hosts the finder with no OrderBy, so a search lists the configuration
        ' message followed by the generic one.
        Dim lPagina = New Navegador("SinOrden.aspx").Clic("fndVentas$imgBuscar")
        Assert.Equal({"No se tiene configurado la propiedad ORDER BY, por favor revise esta propiedad.",
                      "Ocurrio un problema, por favor contactese con Help Desk."}, lPagina.Mensajes())
    End Sub

End Class
