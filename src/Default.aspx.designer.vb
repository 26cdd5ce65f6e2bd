Option Strict On
Option Explicit On

Partial Public Class _Default
    Protected WithEvents fndVentas As Global.DataFinder.Buscador
    Protected WithEvents btnFilaSeleccionada As Global.System.Web.UI.WebControls.Button
    Protected WithEvents grvFilaSeleccionada As Global.System.Web.UI.WebControls.GridView
End Class
