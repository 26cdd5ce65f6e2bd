Imports System.IO
Imports Xunit

' The rules that the jobs rest on: search terms, the pager's page, and the query file's checks.
Public Class ReglasTests

    ''' <summary>
    ''' Each case is a search term and the expected Ids in grid order. A number and a date each find
    ''' one row. Quoted "Ana Pérez" matches as one phrase and finds only row 2. "Pérez  Gómez "
    ''' ignores the extra spaces and finds rows matching either word, 4, 2 and 1.
    ''' </summary>
    <Theory>
    <InlineData("1500.5", "1")>
    <InlineData("2024-01-22", "2")>
    <InlineData("""Ana Pérez""", "2")>
    <InlineData("Pérez  Gómez ", "4,2,1")>
    <InlineData("zzz", "")>
    Public Sub FiltraPorTermino(pTexto As String, pIds As String)
        Dim lPagina = New Navegador().Buscar(pTexto)
        Assert.Equal(pIds, lPagina.Ids())
        ' Checked both ways: the no-results text appears exactly when no Ids are shown.
        Assert.Equal(pIds = "", lPagina.Html.Contains("No se encontraron resultados."))
    End Sub

    <Fact>
    Public Sub ConservaLaPaginaOTomaLaUltima()
        ' From page 2 at 10 per page, switching to 20 keeps page 2, holding Ids 10 to 1. Switching
        ' to 50 leaves a single page, so the pager falls back to it and all 30 rows show.
        Dim lPagina = New Navegador().Enviar("__EVENTTARGET", "fndVentas$ddlPaginas", "fndVentas$ddlPaginas", "2")
        lPagina.Enviar("__EVENTTARGET", "fndVentas$ddlCantidadRegistros", "fndVentas$ddlCantidadRegistros", "20")
        Assert.Equal("10,9,8,7,6,5,4,3,2,1", lPagina.Ids())
        lPagina.Enviar("__EVENTTARGET", "fndVentas$ddlCantidadRegistros", "fndVentas$ddlCantidadRegistros", "50")
        Assert.Equal(30, lPagina.Filas().Count)
        Assert.Contains("de 1 Páginas", lPagina.Html)
    End Sub

    ''' <summary>
    ''' The 'UPDATE' case shows that the check rejects these words even inside a string literal.
    ''' </summary>
    <Theory>
    <InlineData(Nothing, "No se encontro el archivo que contiene la consulta.")>
    <InlineData("SELECT Id, Fecha FROM Ventas", "El archivo de consulta no tiene el formato requerido, revise el archivo.")>
    <InlineData("-- $TART --" & vbLf & "INSERT INTO Ventas (Id) SELECT 99", "El archivo de consulta tiene comandos de ejecución invalidos (INSERT, UPDATE, DELETE, ORDER BY), revise su consulta.")>
    <InlineData("-- $TART --" & vbLf & "SELECT Id, Fecha FROM Ventas WHERE 'UPDATE' = ''", "El archivo de consulta tiene comandos de ejecución invalidos (INSERT, UPDATE, DELETE, ORDER BY), revise su consulta.")>
    <InlineData("-- $TART --" & vbLf & "DELETE FROM Ventas", "El archivo de consulta tiene comandos de ejecución invalidos (INSERT, UPDATE, DELETE, ORDER BY), revise su consulta.")>
    <InlineData("-- $TART --" & vbLf & "SELECT Id, Fecha FROM Ventas ORDER BY Id", "El archivo de consulta tiene comandos de ejecución invalidos (INSERT, UPDATE, DELETE, ORDER BY), revise su consulta.")>
    <InlineData("-- $TART --" & vbLf & "SELECT Id, Fecha FROM NoExiste", "Ocurrio un problema al conectarse a la base de datos, revise su conexion.")>
    Public Sub RechazaArchivosDeConsultaInvalidos(pConsulta As String, pMensaje As String)
        ' The site served by test.sh is a copy: its query file is swapped, then put back.
        Dim lArchivo = Path.Combine(Environment.GetEnvironmentVariable("DATAFINDER_SITE"), "Consultas", "Ventas.sql")
        Dim lOriginal = File.ReadAllText(lArchivo)
        Try
            ' Deleted first so the Nothing case leaves no file at all and gets the not-found
            ' message.
            File.Delete(lArchivo)
            ' A comment line is put above the tested text, so the $TART marker is never on the
            ' first line of the file.
            If pConsulta IsNot Nothing Then File.WriteAllText(lArchivo, "-- Prueba" & vbLf & pConsulta)
            Assert.Contains(pMensaje, New Navegador().Mensajes())
        Finally
            ' Restored in Finally so later tests read the original query even when the assertion
            ' fails.
            File.WriteAllText(lArchivo, lOriginal)
        End Try
    End Sub

End Class
