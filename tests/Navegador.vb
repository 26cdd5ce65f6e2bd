Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' A page of the site served by test.sh, read and posted back as a browser posts its form.
Public Class Navegador
    ''' <summary>
    ''' One client is shared by every instance and points at the site on port 8089; the tests run
    ''' one at a time, so no two posts overlap.
    ''' </summary>
    Private Shared ReadOnly Http As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8089/")}
    Private ReadOnly mRuta As String
    Public Property Html As String

    Public Sub New(Optional pRuta As String = "Default.aspx")
        mRuta = pRuta
        ' Blocks on Result so tests stay synchronous; the returned HTML is the state that Enviar
        ' posts back.
        Html = Http.GetAsync(pRuta).Result.Content.ReadAsStringAsync().Result
    End Sub

    ' Posts the form with its hidden and text fields and selected options, then the given name/value pairs.
    Public Function Enviar(ParamArray pCampos As String()) As Navegador
        ' Fields are rebuilt from the last response each time, so its hidden fields, view state
        ' among them, go back with every post; a later pair with the same name overwrites an
        ' earlier value.
        Dim lCampos As New Dictionary(Of String, String)
        For Each lInput As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim lNombre = Atributo(lInput.Value, "name")
            ' Submit, image and checkbox inputs are skipped, so a button counts as clicked only
            ' when its name is passed in pCampos.
            If lNombre IsNot Nothing AndAlso {"hidden", "text"}.Contains(Atributo(lInput.Value, "type")) Then
                lCampos(lNombre) = If(Atributo(lInput.Value, "value"), "")
            End If
        Next
        For Each lSelect As Match In Regex.Matches(Html, "<select name=""([^""]+)""(.*?)</select>", RegexOptions.Singleline)
            ' Relies on selected being written before value in each option; a select with no
            ' marked option sends nothing.
            Dim lOpcion = Regex.Match(lSelect.Groups(2).Value, "selected=""selected"" value=""([^""]*)""")
            If lOpcion.Success Then lCampos(lSelect.Groups(1).Value) = lOpcion.Groups(1).Value
        Next
        For i = 0 To pCampos.Length - 1 Step 2
            ' pCampos is read as name, value, name, value; an odd count throws
            ' IndexOutOfRangeException on the last name.
            lCampos(pCampos(i)) = pCampos(i + 1)
        Next
        Html = Http.PostAsync(mRuta, New FormUrlEncodedContent(lCampos)).Result.Content.ReadAsStringAsync().Result
        Return Me
    End Function

    Public Function Clic(pBoton As String) As Navegador
        ' An image button posts its click coordinates as name.x and name.y, and ASP.NET takes
        ' their presence as the click.
        Return Enviar(pBoton & ".x", "1", pBoton & ".y", "1")
    End Function

    Public Function Buscar(pTexto As String) As Navegador
        Return Enviar("fndVentas$txtBuscar", pTexto, "fndVentas$imgBuscar.x", "1", "fndVentas$imgBuscar.y", "1")
    End Function

    ' Cells of the data rows of a grid, as the browser shows them.
    Public Function Filas(Optional pGrid As String = "fndVentas_grvBuscador") As List(Of String())
        ' The match runs from the grid's id to the first </table> after it; header rows hold only
        ' th cells, give empty arrays and are dropped by the Length filter.
        Dim lTabla = Regex.Match(Html, "id=""" & pGrid & """.*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(lTabla, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).
            Select(Function(f) Regex.Matches(f.Groups(1).Value, "<td>(.*?)</td>").Select(Function(c) WebUtility.HtmlDecode(c.Groups(1).Value)).ToArray()).
            Where(Function(c) c.Length > 0).ToList()
    End Function

    ' The Id column of the control's grid, joined by commas.
    Public Function Ids() As String
        ' Index 1 is the Id because cell 0 holds the selection link, as the SeleccionaUnaFila
        ' pattern shows.
        Return String.Join(",", Filas().Select(Function(c) c(1)))
    End Function

    Public Function Mensajes() As String()
        Dim lLista = Regex.Match(Html, "<select[^>]*fndVentas\$lstMensajes.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(lLista, "<option[^>]*>(.*?)</option>").Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToArray()
    End Function

    Public Function Valor(pNombre As String) As String
        Dim lInput = Regex.Match(Html, "<input\b[^>]*name=""" & Regex.Escape(pNombre) & """[^>]*>").Value
        Return Atributo(lInput, "value")
    End Function

    Private Shared Function Atributo(pEtiqueta As String, pNombre As String) As String
        Dim m = Regex.Match(pEtiqueta, "\b" & pNombre & "=""([^""]*)""")
        ' Gives Nothing when the attribute is absent, which Enviar turns into an empty value.
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function
End Class
