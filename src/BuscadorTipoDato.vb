''' <summary>
''' Tipo de dato de una columna del buscador; Cadena es el valor por defecto
''' </summary>
Public Enum BuscadorTipoDato
    Cadena
    Numero
    Fecha
End Enum
