Option Compare Text
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Configuration

Public Partial Class Buscador
    Inherits System.Web.UI.UserControl
    Private Const gConexion = "CNN"
    Private gMensajes As List(Of String)
    Private gMostrarExcepcion As Boolean
    Private gParametros As List(Of Object)

#Region "Propiedades"

    ''' <summary>
    ''' Elemento del WUC, que almacena la consulta a ser ejecutada
    ''' </summary>
    ''' <value>Consulta SQL</value>
    ''' <returns>Devuelve la consulta SQL configurada</returns>
    Public Property Consulta() As String
        Get
            Dim lValor As Object = ViewState("Consulta")
            If lValor Is Nothing Then Return ""
            Return lValor.ToString
        End Get
        Set(pConsulta As String)
            hddConsulta.Value = pConsulta
            ViewState("Consulta") = pConsulta
        End Set
    End Property

    Public Property OrderBy() As String
        Get
            Dim lValor As Object = ViewState("OrderBy")
            If lValor Is Nothing Then Return ""
            Return lValor.ToString
        End Get
        Set(pOrderBy As String)
            hddOrderBy.Value = pOrderBy
            ViewState("OrderBy") = pOrderBy
        End Set
    End Property

    Public Property TipoOrden() As String
        Get
            Return hddTipoOrden.Value
        End Get
        Set(pTipoOrden As String)
            hddTipoOrden.Value = pTipoOrden
        End Set
    End Property

    ''' <summary>
    ''' Número de página que tiene el buscador
    ''' </summary>
    ''' <value>Número, pagina dentro del paginador actual</value>
    ''' <returns>Devuelve el número de página actual que esta displayado en el buscador</returns>
    Public Property Pagina() As Int32
        Get
            Return Convert.ToInt32(ddlPaginas.SelectedItem.Text)
        End Get
        Set(pPagina As Int32)
            hddPagina.Value = pPagina.ToString.Trim
            ddlPaginas.Items.Clear()
            ddlPaginas.Items.Add(hddPagina.Value)
        End Set
    End Property

    Public Property CantidadRegistros() As Int32
        Get
            Return Convert.ToInt32(ddlCantidadRegistros.SelectedValue)
        End Get
        Set(pCantidadRegistros As Int32)
            hddCantidadRegistros.Value = pCantidadRegistros.ToString.Trim
            ddlCantidadRegistros.SelectedValue = hddCantidadRegistros.Value
        End Set
    End Property

    ''' <summary>
    ''' Titulo que se visualizará en el componente
    ''' </summary>
    ''' <value>Cadena de caracteres, que se visualizara en el componente</value>
    ''' <returns>Devuelve el titulo configurado en el componente</returns>
    Public Property Titulo() As String
        Get
            Return Me.lblTitulo.Text
        End Get
        Set(pTitulo As String)
            Me.lblTitulo.Text = pTitulo
        End Set
    End Property

    ''' <summary>
    ''' Visibilidad del titulo
    ''' </summary>
    ''' <value>True or False</value>
    ''' <returns>Devuelve el estado de visualización del Label del titulo</returns>
    Public Property TituloVisible() As Boolean
        Get
            ' The hidden field must hold text that parses as a Boolean. Page_Load reads it on
            ' every request, inside its Try.
            Return Convert.ToBoolean(hddTituloVisible.Value)
        End Get
        Set(pValor As Boolean)
            hddTituloVisible.Value = pValor.ToString
        End Set
    End Property

    ''' <summary>
    ''' Almacena el indice del registro seleccionado
    ''' </summary>
    ''' <value>Indice de registro seleccionado</value>
    ''' <returns>Indice del elemento seleccionado</returns>
    Public Property RegistroSeleccionado() As Int32
        Get
            Return Convert.ToInt32(Me.hddRegistroSeleccionado.Value)
        End Get
        Set(pSeleccion As Int32)
            Me.hddRegistroSeleccionado.Value = pSeleccion.ToString
            ' The grid's SelectedIndex is set too, so the highlighted row always matches the
            ' stored index.
            Me.grvBuscador.SelectedIndex = pSeleccion
        End Set
    End Property

    ''' <summary>
    ''' Columnas del grid
    ''' </summary>
    ''' <value>Seteo de una lista de objetos con la lista de columnas</value>
    ''' <returns>Lista de objetos con la lista de columnas</returns>
    Private Property Columnas() As List(Of BuscadorColumna)
        Get
            Dim ListaColumnas As New List(Of BuscadorColumna)
            If Not ViewState("BuscadorColumnas") Is Nothing Then
                ListaColumnas = DirectCast(ViewState("BuscadorColumnas"), List(Of BuscadorColumna))
            End If
            Return ListaColumnas
        End Get
        Set(ByVal Value As List(Of BuscadorColumna))
            If ViewState("BuscadorColumnas") Is Nothing Then
                ViewState.Add("BuscadorColumnas", Value)
            Else
                ViewState("BuscadorColumnas") = Value
            End If
        End Set
    End Property

#End Region

#Region "Definición de Enumeraciones"

    ''' <summary>
    ''' Permite conocer el tipo de búsqueda soportada
    ''' </summary>
    ''' <remarks>Los tipos de búsqueda soportada son; 0 - Resumida, 1 - Avanzada</remarks>
    Private Enum TipoBusqueda
        Resumida = 0
        Avanzada = 1
    End Enum

#End Region

#Region "Mecanismo de búsqueda"

    ''' <summary>
    ''' Obtiene de WEB.CONFIG la cadena de conexión a la base de datos
    ''' </summary>
    ''' <returns>Devuelve la cadena de conexión a la base de datos</returns>
    Private Function GetConexion() As String
        ' A connection string named by gConexion must exist in the configuration file.
        Return ConfigurationManager.ConnectionStrings(gConexion).ConnectionString
    End Function

    ''' <summary>
    ''' Muestra por la WEB los mensajes capturados
    ''' </summary>
    ''' <remarks>Muestra la lista de mensajes que se encuentran en la colección gMensajes</remarks>
    Private Sub MostrarMensajes()
        lstMensajes.DataSource = Nothing
        If Not gMensajes Is Nothing Then
            If gMensajes.Count > 0 Then
                lstMensajes.DataSource = gMensajes
                lstMensajes.DataBind()
                mtvBuscador.SetActiveView(vError)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Obtiene las columnas que tiene el conjunto de datos solicitado y almacena los metadatos
    ''' </summary>
    ''' <param name="pDataSet">Conjunto de datos con los resultados de la búsqueda</param>
    ''' <remarks>El proceso define la lista de columnas existente en el grid, para poder construir las cláusulas en función al tipo de dato</remarks>
    Private Sub ObtenerColumnas(ByVal pDataSet As DataSet)
        Dim lstColumnas As New List(Of BuscadorColumna)
        Dim lColumna As BuscadorColumna
        ' Only the first table is inspected. Types not listed here leave Tipo unset by this code.
        For Each columna As DataColumn In pDataSet.Tables(0).Columns
            lColumna = New BuscadorColumna
            lColumna.Nombre = columna.ColumnName
            Select Case columna.DataType.ToString
                Case "System.String"
                    lColumna.Tipo = BuscadorTipoDato.Cadena
                Case "System.Int16", "System.Int32", "System.Int64", "System.Double", "System.Decimal"
                    lColumna.Tipo = BuscadorTipoDato.Numero
                Case "System.DateTime"
                    lColumna.Tipo = BuscadorTipoDato.Fecha
            End Select
            lstColumnas.Add(lColumna)
        Next
        ' An empty schema leaves the previously stored column list in place.
        If lstColumnas.Count > 0 Then
            Columnas = lstColumnas
        End If
    End Sub

    ''' <summary>
    ''' Obtiene la consulta SQL del archivo configurado en el WUC
    ''' </summary>
    ''' <returns>Devuelve la consulta SQL desde el archivo configurado</returns>
    Private Function ObtenerConsulta() As String
        Dim consulta As String = ""
        ' Consulta is a file name resolved under the /Consultas folder of the site.
        Dim lArchivo As New FileInfo(Server.MapPath("/Consultas/" & Me.Consulta))
        If lArchivo.Exists Then
            Dim lector As StreamReader = lArchivo.OpenText()
            consulta = lector.ReadToEnd
            lector.Close()
            ' The marker must appear after position 0, since a file that begins with it is
            ' rejected. Only the text after the marker is kept, and 11 is the marker's length.
            ' Example: marker at index 20, so the query starts at index 31.
            If consulta.IndexOf("-- $TART --") > 0 Then
                consulta = consulta.Substring(consulta.IndexOf("-- $TART --") + 11, consulta.Length - (consulta.IndexOf("-- $TART --") + 11))
                consulta = consulta.Trim
                'Validando que el archivo de consulta no tenga comando de inserción actualización o eliminación
                If Not RegularExpressions.Regex.IsMatch(consulta.ToUpper, "\b(INSERT|UPDATE|DELETE|ORDER BY)\b") Then
                    Return consulta
                Else
                    'No se puede ejecutar un comando de inserción o actualización
                    gMensajes.Add("El archivo de consulta tiene comandos de ejecución invalidos (INSERT, UPDATE, DELETE, ORDER BY), revise su consulta.")
                    Throw New Exception("El archivo de consulta tiene comandos de ejecución invalidos (INSERT, UPDATE, DELETE, ORDER BY), revise su consulta.")
                End If
            Else
                'El archivo no tiene el formato requerido
                gMensajes.Add("El archivo de consulta no tiene el formato requerido, revise el archivo.")
                Throw New Exception("El archivo de consulta no tiene el formato requerido, revise el archivo.")
            End If
        Else
            'El archivo no exite
            gMensajes.Add("No se encontro el archivo que contiene la consulta.")
            Throw New Exception("No se encontro el archivo que contiene la consulta.")
        End If
    End Function

    ''' <summary>
    ''' Construye la consulta SQL más los elementos del buscador
    ''' </summary>
    ''' <param name="pScript">Instrucción Script base</param>
    ''' <returns>Devuelve la instrucción más los filtros necesarios</returns>
    Private Function ObtenerConsultaConFiltros(ByVal pScript As String) As String
        Dim cadena As New StringBuilder
        Dim valor As String
        Dim _primeraCondicion As Boolean = False
        Dim _terminos() As String
        ' The list is rebuilt on each search and is used by both the count query and the page
        ' query.
        gParametros = New List(Of Object)
        If txtBuscar.Text.Trim.Length > 0 Then
            cadena.Append("SELECT * FROM ( ")
            cadena.Append(pScript)
            cadena.Append(" ) K ")
            ' Columnas is read from ViewState: the columns learned from an earlier result set.
            ' Before any rows were bound the list is empty, so the columns are read from a page
            ' of the unfiltered query, without its RowNumber.
            If Columnas.Count = 0 Then
                Dim lEsquema As DataSet = EjecutarConsulta(pScript)
                lEsquema.Tables(0).Columns.Remove("RowNumber")
                ObtenerColumnas(lEsquema)
            End If
            For Each columna As BuscadorColumna In Columnas
                ' Text wrapped in double quotes is searched as one phrase. The outer spaces and
                ' every double quote are removed, so the inner spaces stay part of the value.
                If txtBuscar.Text.Trim.StartsWith("""") And txtBuscar.Text.Trim.EndsWith("""") Then
                    valor = txtBuscar.Text.Trim.Replace("""", "")
                    Select Case columna.Tipo
                        Case BuscadorTipoDato.Cadena
                            If Not _primeraCondicion Then
                                ' Every condition is joined with OR, so a row matches when any
                                ' term matches any column. Column names are bracketed, and values
                                ' always go in as parameters.
                                cadena.Append(" WHERE K.[" & columna.Nombre & "] LIKE '%' + " + AgregarParametro(valor) + " + '%'")
                                _primeraCondicion = True
                            Else
                                cadena.Append(" OR K.[" & columna.Nombre & "] LIKE '%' + " + AgregarParametro(valor) + " + '%'")
                            End If
                        Case BuscadorTipoDato.Fecha
                            ' The date is sent as text and SQL Server converts it when comparing,
                            ' so the server's date settings decide how it is read.
                            If IsDate(valor) Then
                                If Not _primeraCondicion Then
                                    cadena.Append(" WHERE K.[" & columna.Nombre & "] = " + AgregarParametro(valor))
                                    _primeraCondicion = True
                                Else
                                    cadena.Append(" OR K.[" & columna.Nombre & "] = " + AgregarParametro(valor))
                                End If
                            End If
                        Case BuscadorTipoDato.Numero
                            If IsNumeric(valor) Then
                                If Not _primeraCondicion Then
                                    cadena.Append(" WHERE K.[" & columna.Nombre & "] = " + AgregarParametro(CDbl(valor)))
                                    _primeraCondicion = True
                                Else
                                    cadena.Append(" OR K.[" & columna.Nombre & "] = " + AgregarParametro(CDbl(valor)))
                                End If
                            End If
                    End Select
                Else
                    ' The text is split on spaces; empty terms take no part.
                    _terminos = txtBuscar.Text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    For Each termino As String In _terminos
                        valor = termino
                        Select Case columna.Tipo
                            Case BuscadorTipoDato.Cadena
                                If Not _primeraCondicion Then
                                    cadena.Append(" WHERE K.[" & columna.Nombre & "] LIKE '%' + " + AgregarParametro(valor) + " + '%'")
                                    _primeraCondicion = True
                                Else
                                    cadena.Append(" OR K.[" & columna.Nombre & "] LIKE '%' + " + AgregarParametro(valor) + " + '%'")
                                End If
                            Case BuscadorTipoDato.Fecha
                                If IsDate(valor) Then
                                    If Not _primeraCondicion Then
                                        cadena.Append(" WHERE K.[" & columna.Nombre & "] = " + AgregarParametro(valor))
                                        _primeraCondicion = True
                                    Else
                                        cadena.Append(" OR K.[" & columna.Nombre & "] = " + AgregarParametro(valor))
                                    End If
                                End If
                            Case BuscadorTipoDato.Numero
                                If IsNumeric(valor) Then
                                    If Not _primeraCondicion Then
                                        cadena.Append(" WHERE K.[" & columna.Nombre & "] = " + AgregarParametro(CDbl(valor)))
                                        _primeraCondicion = True
                                    Else
                                        cadena.Append(" OR K.[" & columna.Nombre & "] = " + AgregarParametro(CDbl(valor)))
                                    End If
                                End If
                        End Select
                    Next
                End If
            Next
        Else
            cadena.AppendLine(pScript)
        End If
        Return cadena.ToString
    End Function

    ''' <summary>
    ''' Registra un valor de búsqueda como parámetro de la consulta
    ''' </summary>
    ''' <param name="pValor">Valor del filtro</param>
    ''' <returns>Nombre del parámetro a usar en la consulta</returns>
    Private Function AgregarParametro(ByVal pValor As Object) As String
        ' Parameter names follow their position in gParametros. The third call returns "@p2".
        ' AgregarParametros rebuilds the same names from the same order, so entries must only ever
        ' be appended.
        gParametros.Add(pValor)
        Return "@p" & (gParametros.Count - 1).ToString
    End Function

    ''' <summary>
    ''' Agrega al comando los parámetros registrados para los filtros
    ''' </summary>
    ''' <param name="pComando">Comando a ejecutar</param>
    Private Sub AgregarParametros(ByVal pComando As SqlCommand)
        ' gParametros stays Nothing until ObtenerConsultaConFiltros has run.
        If gParametros Is Nothing Then Exit Sub
        For indice As Integer = 0 To gParametros.Count - 1
            pComando.Parameters.AddWithValue("@p" & indice.ToString, gParametros(indice))
        Next
    End Sub

    ''' <summary>
    ''' Obtiene el conjunto de datos aplicando la paginación, para ser mostrado enel grid
    ''' </summary>
    ''' <returns>Conjunto de datos</returns>
    Private Function EjecutarConsulta(ByVal pScript As String) As DataSet
        Dim BD As New DataSet
        Dim DA As SqlDataAdapter
        Dim CNN As New SqlClient.SqlConnection(GetConexion)
        Dim _pagina As Integer = 0
        Dim _cantidad As Integer = 0
        Dim _desde As Integer = 0
        Dim _hasta As Integer = 0
        Try
            Try
                'Rescatando la cantidad de regitros por página
                _pagina = Convert.ToInt32(ddlPaginas.SelectedItem.Text)
                _cantidad = Convert.ToInt32(ddlCantidadRegistros.SelectedItem.Text)

                'Calculando las variables para la posición del registro inicial y final
                _desde = (_pagina * _cantidad - _cantidad) + 1
                _hasta = _pagina * _cantidad

                'Construyendo la consulta final
                pScript = "WITH Resultado AS ( " +
                               "SELECT" +
                               vbTab + "*, ROW_NUMBER() OVER (ORDER BY " + OrderBy + " " + TipoOrden + ") AS RowNumber " +
                               "FROM" +
                               vbTab + "(" + pScript + ") AS T " +
                          ") SELECT" +
                               vbTab + "* " +
                          "FROM" +
                               vbTab + "Resultado WHERE" +
                               vbTab + "RowNumber BETWEEN " + _desde.ToString + " AND " + _hasta.ToString

                CNN.Open()
                DA = New SqlDataAdapter(pScript, CNN)
                AgregarParametros(DA.SelectCommand)
                DA.Fill(BD)
            Catch ex As Exception
                gMensajes.Add("Ocurrio un problema al conectarse a la base de datos, revise su conexion.")
            End Try
        Finally
            If CNN.State.Equals(ConnectionState.Closed) = False Then
                CNN.Close()
            End If
        End Try
        Return BD
    End Function

    ''' <summary>
    ''' Obtiene la cantidad de registros que cumple la consulta con los filtros, para mostrar la cantidad de páginas
    ''' </summary>
    ''' <param name="pScript">Instrucción Script</param>
    ''' <returns>Cantidad de registros de a consulta</returns>
    Private Function ObtenerCantidadRegistros(pScript As String) As Integer
        Dim cantidadRegistros As Integer = 0
        Dim lCommand As SqlCommand
        Dim lCnn As New SqlConnection(GetConexion)
        Try
            Try
                'Construyendo la consulta final
                pScript = "WITH Resultado AS ( " +
                               "SELECT" +
                               vbTab + "*, ROW_NUMBER() OVER (ORDER BY " + OrderBy + ") AS RowNumber " +
                               "FROM" +
                               vbTab + "(" + pScript + ") AS T " +
                          ") SELECT" +
                               vbTab + "COUNT(*) " +
                          "FROM" +
                               vbTab + "Resultado"

                lCnn.Open()
                lCommand = New SqlCommand(pScript, lCnn)
                AgregarParametros(lCommand)
                cantidadRegistros = Convert.ToInt32(lCommand.ExecuteScalar)
            Catch ex As Exception
                gMensajes.Add("Ocurrio un problema al conectarse a la base de datos, revise su conexion.")
            End Try
        Finally
            If lCnn.State.Equals(ConnectionState.Closed) = False Then
                lCnn.Close()
            End If
        End Try
        Return cantidadRegistros
    End Function

    ''' <summary>
    ''' Determina si el Label del titulo se mostrara o no
    ''' </summary>
    Private Sub HabilitarTitulo()
        lblTitulo.Visible = Me.TituloVisible
    End Sub

#End Region

#Region "Metodos públicos que puede usar el control en un formulario"
    ''' <summary>
    ''' Realiza la búsqueda del información solicitada, aplicando los filtros configurados
    ''' </summary>
    Public Overloads Sub DataBind()
        Try
            'Declarando variables
            Dim _consulta As String = ""
            Dim _dataset As DataSet

            'Rescatando el consulta SQL
            gMostrarExcepcion = False
            gMensajes = New List(Of String)
            'Validando el orden, para saber si esta configurado antes de ejecutar la consulta
            If Me.OrderBy = "" Then
                gMensajes.Add("No se tiene configurado la propiedad ORDER BY, por favor revise esta propiedad.")
                ' This throws without a message. The Catch below then adds the generic message as
                ' well, so the user sees both.
                Throw New Exception()
            End If
            _consulta = ObtenerConsulta()
            _consulta = ObtenerConsultaConFiltros(_consulta)
            ' The count must run before EjecutarConsulta. ConstruirLinks rebuilds ddlPaginas and
            ' moves its selection back into range, and EjecutarConsulta then reads that selection
            ' as the page to fetch.
            ConstruirLinks(ObtenerCantidadRegistros(_consulta))
            _dataset = EjecutarConsulta(_consulta)

            'Dando el formato al grid
            If _dataset.Tables.Count > 0 Then
                If _dataset.Tables(0).Rows.Count > 0 Then
                    grvBuscador.DataSource = _dataset

                    'Removiendo las columnas no deseadas en el grid
                    _dataset.Tables(0).Columns.Remove("RowNumber")

                    'Obteniendo la cabecera del conjunto de datos
                    ObtenerColumnas(_dataset)

                    grvBuscador.DataBind()
                    ' Each new bind resets the selection to the first row of the page.
                    Me.RegistroSeleccionado = 0

                    mtvBuscador.SetActiveView(vBuscador)
                Else
                    mtvBuscador.SetActiveView(vSinResultados)
                End If
            Else
                mtvBuscador.SetActiveView(vSinResultados)
            End If


        Catch ex As Exception
            ' In the shown code gMostrarExcepcion is only ever set to False, so the generic
            ' message is the one added.
            If gMostrarExcepcion Then
                gMensajes.Add(ex.Message)
            Else
                gMensajes.Add("Ocurrio un problema, por favor contactese con Help Desk.")
            End If
        Finally
            ' When messages exist, the error view replaces whatever view was chosen above.
            MostrarMensajes()
        End Try
    End Sub
#End Region

#Region "Paginación"
    ''' <summary>
    ''' Construye el cuadro de control del paginador
    ''' </summary>
    ''' <param name="pCantidadRegistros">Cantidad de resgistros en la base de datos</param>
    Private Sub ConstruirLinks(ByVal pCantidadRegistros As Integer)
        Dim pNumeroPagina As Integer
        Dim pSeleccionado As Integer = 0
        Dim pTotalPaginas As Integer = 0

        'Rescatando la cantidad de registros por página y la página seleccionada
        pSeleccionado = Convert.ToInt32(ddlPaginas.SelectedItem.Text)
        ' Here the page size comes from Value, while EjecutarConsulta uses Text, so both must hold
        ' the same number. In VB, / divides as floating point: 45 rows / 10 = 4.5, which rounds up
        ' to 5 pages.
        pTotalPaginas = Convert.ToInt32(Math.Ceiling(pCantidadRegistros / Convert.ToInt32(ddlCantidadRegistros.SelectedItem.Value)))

        'Validando si la pagina calculada tiene al menos una página
        If pTotalPaginas = 0 Then pTotalPaginas = 1

        'Borrando las paginas existentes, para construir una nueva
        ddlPaginas.Items.Clear()

        For pNumeroPagina = 1 To pTotalPaginas
            'Agregando la página al desplegable del paginador
            ddlPaginas.Items.Add(pNumeroPagina.ToString)
        Next

        ' The current page is kept if it still exists, otherwise the last page is used. Example:
        ' on page 7, a new filter that yields 3 pages shows page 3.
        If pTotalPaginas >= pSeleccionado Then
            ddlPaginas.SelectedValue = pSeleccionado.ToString
        Else
            ddlPaginas.SelectedValue = pTotalPaginas.ToString
        End If

        lblCantidadTotalPaginas.Text = "&nbsp; de " + pTotalPaginas.ToString + " Páginas"
    End Sub
#End Region

#Region "Mecanismos de rescate de elementos"

    Public Function FilaSeleccionada() As DataTable
        Dim dResultado As New DataTable
        Dim _columnas As List(Of BuscadorColumna)
        Dim dFila As DataRow
        Dim cont As Integer = 0

        _columnas = Me.Columnas
        For Each col As BuscadorColumna In _columnas
            Select Case col.Tipo
                Case BuscadorTipoDato.Cadena
                    dResultado.Columns.Add(col.Nombre, Type.GetType("System.String"))
                Case BuscadorTipoDato.Fecha
                    dResultado.Columns.Add(col.Nombre, Type.GetType("System.DateTime"))
                Case BuscadorTipoDato.Numero
                    ' All numeric types come back as Decimal, whatever their source type.
                    dResultado.Columns.Add(col.Nombre, Type.GetType("System.Decimal"))
            End Select
        Next

        If Me.RegistroSeleccionado >= 0 Then
            dFila = dResultado.NewRow
            For cont = 0 To (_columnas.Count) - 1
                ' Cell 0 is skipped. Column i of Columnas is read from cell i + 1 of the selected
                ' row, so the grid's data cells must keep the same order as the result columns.
                dFila(cont) = Server.HtmlDecode(Me.grvBuscador.Rows(Me.RegistroSeleccionado).Cells(cont + 1).Text)
            Next
            dResultado.Rows.Add(dFila)
        End If
        Return dResultado
    End Function

#End Region

#Region "Adicionamiento de Atributos"

    ''' <summary>
    ''' Agrega los atributos a los diferentes componentes del Control de Usuario del Buscador
    ''' </summary>
    Private Sub AgregarAtributos()
        ' Keystrokes in the box are passed to the client function BuscadorClick, along with the
        ' search button's ClientID.
        txtBuscar.Attributes.Add("onkeypress", "return BuscadorClick(event,'" & imgBuscar.ClientID & "')")
    End Sub

#End Region

#Region "Eventos de control"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'Visibilidad del título
            HabilitarTitulo()

            If Not Page.IsPostBack Then
                AgregarAtributos()
                gMensajes = New List(Of String)
                gMostrarExcepcion = False
                txtBuscar.Focus()
            End If
        Catch ex As Exception
            If gMostrarExcepcion Then
                gMensajes.Add(ex.Message)
            Else
                gMensajes.Add("Ocurrio un problema, por favor contactese con Help Desk.")
            End If
        Finally
            MostrarMensajes()
        End Try
    End Sub

    ''' <summary>
    ''' Evento Change de la cantidad maxima de registros mostrados por página
    ''' </summary>
    Private Sub ddlCantidadRegistros_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlCantidadRegistros.SelectedIndexChanged
        Databind()
        txtBuscar.Focus()
    End Sub

    ''' <summary>
    ''' Evento Change de la paginación del grid
    ''' </summary>
    Private Sub ddlPaginas_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlPaginas.SelectedIndexChanged
        DataBind()
        txtBuscar.Focus()
    End Sub

    ''' <summary>
    ''' Evento que acciona la selección de registro
    ''' </summary>
    Protected Sub grvBuscador_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grvBuscador.RowCommand

        Dim pRegistro As Int32
        ' Option Compare Text makes this Select Case match regardless of case.
        Select Case e.CommandName
            Case "SELECCIONAR"
                ' CommandArgument must be the row index within the current page, because
                ' FilaSeleccionada indexes grvBuscador.Rows with it.
                pRegistro = Convert.ToInt32(e.CommandArgument)
                RegistroSeleccionado = pRegistro
        End Select

    End Sub

    ''' <summary>
    ''' Buscador por clic al botón
    ''' </summary>
    Protected Sub imgBuscar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgBuscar.Click
        DataBind()
        txtBuscar.Focus()
    End Sub

    Protected Sub btnActualizar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnActualizar.Click
        DataBind()
        txtBuscar.Focus()
    End Sub

#End Region

End Class
