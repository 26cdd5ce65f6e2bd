''' <summary>
''' Columna del conjunto de resultados: nombre y tipo de dato, usados para construir los filtros
''' </summary>
<Serializable>
Public Class BuscadorColumna
    Public Property Nombre As String
    Public Property Tipo As BuscadorTipoDato
End Class
