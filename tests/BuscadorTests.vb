Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One test a job, through the example page served as a browser uses it.
Public Class BuscadorTests

    <Fact>
    Public Sub MuestraTituloYPrimeraPagina()
        Dim lPagina As New Navegador()
        Assert.Contains(">Ventas</span>", lPagina.Html)
        Assert.Contains("de 3 Páginas", lPagina.Html)
        Assert.Equal(10, lPagina.Filas().Count)
        Assert.Empty(lPagina.Mensajes())
    End Sub

End Class
