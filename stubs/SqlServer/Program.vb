' Stand-in for SQL Server, for DataFinder's example and tests only: it is not SQL Server.
' It listens on 127.0.0.1, speaks the part of the TDS protocol that System.Data.SqlClient uses
' (PRELOGIN, LOGIN7, SQL batches and sp_executesql calls) and hands each statement to an in-memory
' SQLite database loaded from a T-SQL script.
' Use: SqlServer <port> <script.sql>
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Module Program
    Private ReadOnly Base As New SqliteConnection("Data Source=:memory:")
    Private ReadOnly Invariante As CultureInfo = CultureInfo.InvariantCulture

    Sub Main(args As String())
        Base.Open()
        Using lComando = Base.CreateCommand()
            lComando.CommandText = File.ReadAllText(args(1))
            lComando.ExecuteNonQuery()
        End Using
        Dim lEscucha As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        lEscucha.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & args(0))
        Do
            Dim lCliente = lEscucha.AcceptTcpClient()
            Dim lHilo As New Threading.Thread(Sub() Atender(lCliente)) With {.IsBackground = True}
            lHilo.Start()
        Loop
    End Sub

    Private Sub Atender(pCliente As TcpClient)
        Using pCliente
            Dim lFlujo = pCliente.GetStream()
            Try
                Do
                    Dim lTipo As Byte
                    Dim lMensaje = LeerMensaje(lFlujo, lTipo)
                    If lMensaje Is Nothing Then Exit Do
                    ' Message types other than these four get no answer here, unlike SQL Server,
                    ' which also answers an attention message sent to cancel a running request.
                    Select Case lTipo
                        Case &H12 ' PRELOGIN: version 16.0, encryption not supported
                            Enviar(lFlujo, New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
                        Case &H10 ' LOGIN7
                            ' Any LOGIN7 is accepted without looking at user, password or
                            ' requested database, and the session is always put in the DataFinder
                            ' database; SQL Server checks the credentials and can refuse the
                            ' login.
                            Enviar(lFlujo, RespuestaLogin())
                        Case &H1 ' SQL batch, after ALL_HEADERS
                            Dim lInicio = BitConverter.ToInt32(lMensaje, 0)
                            Enviar(lFlujo, Ejecutar(Encoding.Unicode.GetString(lMensaje, lInicio, lMensaje.Length - lInicio), New Dictionary(Of String, Object), False))
                        Case &H3 ' RPC
                            Enviar(lFlujo, EjecutarRpc(lMensaje))
                    End Select
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ' Reads one message, joining its packets until the one marked end of message.
    Private Function LeerMensaje(pFlujo As Stream, ByRef pTipo As Byte) As Byte()
        Dim lDatos As New MemoryStream
        Dim lCabecera(7) As Byte
        Do
            If Not LeerTodo(pFlujo, lCabecera, 8) Then Return Nothing
            pTipo = lCabecera(0)
            Dim lCuerpo((lCabecera(2) * 256 + lCabecera(3)) - 9) As Byte
            If Not LeerTodo(pFlujo, lCuerpo, lCuerpo.Length) Then Return Nothing
            lDatos.Write(lCuerpo, 0, lCuerpo.Length)
        Loop While (lCabecera(1) And 1) = 0
        Return lDatos.ToArray()
    End Function

    Private Function LeerTodo(pFlujo As Stream, pBuffer As Byte(), pCantidad As Integer) As Boolean
        Dim lLeidos = 0
        While lLeidos < pCantidad
            Dim n = pFlujo.Read(pBuffer, lLeidos, pCantidad - lLeidos)
            If n = 0 Then Return False
            lLeidos += n
        End While
        Return True
    End Function

    ' Sends a tabular result (type 4) in packets of at most 4096 bytes.
    Private Sub Enviar(pFlujo As Stream, pDatos As Byte())
        Dim lDesde = 0
        Dim lPaquete As Byte = 1
        Do
            Dim lTamano = Math.Min(4088, pDatos.Length - lDesde)
            Dim lUltimo = lDesde + lTamano >= pDatos.Length
            Dim lTotal = lTamano + 8
            pFlujo.Write(New Byte() {4, CByte(If(lUltimo, 1, 0)), CByte(lTotal >> 8), CByte(lTotal And 255), 0, 0, lPaquete, 0}, 0, 8)
            pFlujo.Write(pDatos, lDesde, lTamano)
            lDesde += lTamano
            lPaquete = CByte((lPaquete + 1) And 255)
            If lUltimo Then Exit Do
        Loop
    End Sub

    Private Function RespuestaLogin() As Byte()
        Dim m As New MemoryStream
        Dim w As New BinaryWriter(m)
        ' ENVCHANGE: database, then collation (Latin1 General, case and accent as SQL Server's default)
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + 2 * "DataFinder".Length)) : w.Write(CByte(1))
        EscribirBVarchar(w, "DataFinder") : w.Write(CByte(0))
        w.Write(CByte(&HE3)) : w.Write(CUShort(8)) : w.Write(CByte(7))
        w.Write(New Byte() {5, 9, 4, &HD0, 0, &H34, 0})
        ' LOGINACK: TDS 7.4
        Dim lNombre = "SQL Server stand-in"
        w.Write(CByte(&HAD)) : w.Write(CUShort(10 + 2 * lNombre.Length)) : w.Write(CByte(1))
        w.Write(New Byte() {&H74, 0, 0, 4})
        EscribirBVarchar(w, lNombre)
        w.Write(New Byte() {16, 0, 0, 0})
        EscribirDone(w, &HFD, 0, 0)
        Return m.ToArray()
    End Function

    ' sp_executesql: the statement, the parameter list, then the values by name.
    Private Function EjecutarRpc(pMensaje As Byte()) As Byte()
        Dim p = BitConverter.ToInt32(pMensaje, 0)
        Dim lLargoNombre = BitConverter.ToUInt16(pMensaje, p)
        p += If(lLargoNombre = &HFFFF, 4, 2 + 2 * lLargoNombre) + 2
        Dim lSentencia As String = Nothing
        Dim lParametros As New Dictionary(Of String, Object)
        Dim lOrden = 0
        While p < pMensaje.Length
            Dim lNombre = Encoding.Unicode.GetString(pMensaje, p + 1, 2 * pMensaje(p))
            p += 2 + 2 * pMensaje(p)
            Dim lValor = LeerValor(pMensaje, p)
            If lOrden = 0 Then lSentencia = CStr(lValor)
            If lOrden > 1 Then lParametros(lNombre) = lValor
            lOrden += 1
        End While
        Return Ejecutar(lSentencia, lParametros, True)
    End Function

    ' TYPE_INFO and value of one parameter: NVARCHAR (or NVARCHAR(MAX) in chunks), INTN or FLTN.
    Private Function LeerValor(pMensaje As Byte(), ByRef p As Integer) As Object
        Dim lTipo = pMensaje(p)
        If lTipo = &HE7 Then
            Dim lMaximo = BitConverter.ToUInt16(pMensaje, p + 1)
            p += 8
            If lMaximo = &HFFFF Then
                Dim lTotal = BitConverter.ToUInt64(pMensaje, p)
                p += 8
                If lTotal = ULong.MaxValue Then Return DBNull.Value
                Dim lTexto As New MemoryStream
                Do
                    Dim lTrozo = BitConverter.ToInt32(pMensaje, p)
                    lTexto.Write(pMensaje, p + 4, lTrozo)
                    p += 4 + lTrozo
                    If lTrozo = 0 Then Return Encoding.Unicode.GetString(lTexto.ToArray())
                Loop
            End If
            Dim lLargo = BitConverter.ToUInt16(pMensaje, p)
            p += 2
            If lLargo = &HFFFF Then Return DBNull.Value
            p += lLargo
            Return Encoding.Unicode.GetString(pMensaje, p - lLargo, lLargo)
        End If
        Dim lBytes = pMensaje(p + 2)
        p += 3 + lBytes
        If lBytes = 0 Then Return DBNull.Value
        If lTipo = &H6D Then Return If(lBytes = 8, BitConverter.ToDouble(pMensaje, p - 8), CDbl(BitConverter.ToSingle(pMensaje, p - 4)))
        If lTipo = &H26 Then Return If(lBytes = 8, BitConverter.ToInt64(pMensaje, p - 8), CLng(BitConverter.ToInt32(pMensaje, p - 4)))
        Throw New NotSupportedException("TDS type " & lTipo.ToString("X2"))
    End Function

    ' Runs one statement in SQLite and answers with its rows, or with an ERROR token.
    Private Function Ejecutar(pSentencia As String, pParametros As Dictionary(Of String, Object), pRpc As Boolean) As Byte()
        Dim m As New MemoryStream
        Dim w As New BinaryWriter(m)
        Dim lNombres As String() = Nothing
        Dim lTipos As String() = Nothing
        Dim lFilas As New List(Of Object())
        Dim lAfectadas = 0
        ' T-SQL joins strings with +, SQLite with ||
        pSentencia = Regex.Replace(pSentencia, "(?<=(?:'|@\w+)\s*)\+(?=\s*(?:'|@))", "||")
        Try
            ' All connections share one in-memory SQLite database and run one statement at a time
            ' under this lock, whereas SQL Server runs sessions concurrently.
            SyncLock Base
                Using lComando = Base.CreateCommand()
                    lComando.CommandText = pSentencia
                    For Each lParametro In pParametros
                        lComando.Parameters.AddWithValue(lParametro.Key, ComoFecha(pSentencia, lParametro.Key, lParametro.Value))
                    Next
                    Using r = lComando.ExecuteReader()
                        ReDim lNombres(r.FieldCount - 1), lTipos(r.FieldCount - 1)
                        For i = 0 To r.FieldCount - 1
                            lNombres(i) = r.GetName(i)
                            Try
                                lTipos(i) = r.GetDataTypeName(i).ToUpperInvariant()
                            Catch ex As Exception
                            End Try
                        Next
                        While r.Read()
                            Dim lFila(r.FieldCount - 1) As Object
                            r.GetValues(lFila)
                            lFilas.Add(lFila)
                        End While
                        lAfectadas = r.RecordsAffected
                    End Using
                End Using
            End SyncLock
        Catch ex As SqliteException
            Dim lTexto = ex.Message
            w.Write(CByte(&HAA)) : w.Write(CUShort(14 + 2 * lTexto.Length))
            ' Every failure is reported with number 50000, state 1 and severity 16 whatever its
            ' cause, unlike SQL Server, which gives each error its own number (208 for an unknown
            ' object name, for instance).
            w.Write(50000) : w.Write(CByte(1)) : w.Write(CByte(16))
            w.Write(CUShort(lTexto.Length)) : w.Write(Encoding.Unicode.GetBytes(lTexto))
            w.Write(CByte(0)) : w.Write(CByte(0)) : w.Write(1)
            EscribirDone(w, If(pRpc, &HFE, &HFD), 2, 0)
            Return m.ToArray()
        End Try
        If lNombres.Length > 0 Then
            ' The type is the declared one, else that of the first value that is not NULL.
            For i = 0 To lTipos.Length - 1
                If lTipos(i) Is Nothing Then
                    Dim lValor = lFilas.Select(Function(f) f(i)).FirstOrDefault(Function(v) Not TypeOf v Is DBNull)
                    lTipos(i) = If(lValor Is Nothing, "TEXT", lValor.GetType().Name.ToUpperInvariant())
                End If
            Next
            EscribirColumnas(w, lNombres, lTipos)
            For Each lFila In lFilas
                w.Write(CByte(&HD1))
                For i = 0 To lFila.Length - 1
                    EscribirValor(w, lTipos(i), lFila(i))
                Next
            Next
            lAfectadas = lFilas.Count
        End If
        If pRpc Then
            EscribirDone(w, &HFF, &H11, lAfectadas)
            w.Write(CByte(&H79)) : w.Write(0)
            EscribirDone(w, &HFE, 0, 0)
        Else
            EscribirDone(w, &HFD, &H10, lAfectadas)
        End If
        Return m.ToArray()
    End Function

    ' A text compared with = is read as a date when it is one, as SQL Server converts it for a date
    ' column, and is given in the form the script's dates are kept in.
    Private Function ComoFecha(pSentencia As String, pNombre As String, pValor As Object) As Object
        Dim lFecha As DateTime
        If TypeOf pValor Is String AndAlso Regex.IsMatch(pSentencia, "=\s*" & pNombre & "\b") AndAlso
           DateTime.TryParse(CStr(pValor), Invariante, DateTimeStyles.None, lFecha) Then
            Return lFecha.ToString(If(lFecha.TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), Invariante)
        End If
        Return pValor
    End Function

    Private Function Clase(pTipo As String) As Char
        If pTipo.Contains("DATE") OrElse pTipo.Contains("TIME") Then Return "D"c
        If pTipo.Contains("INT") Then Return If(pTipo = "INT", "I"c, "L"c)
        ' MONEY, DECIMAL and NUMERIC columns are sent as 8-byte floats, where SQL Server sends
        ' them with their own money and decimal types, so SqlClient reads them as Double here
        ' rather than Decimal.
        If {"REAL", "FLOA", "DOUB", "DEC", "NUM", "MONEY", "SINGLE"}.Any(Function(t) pTipo.Contains(t)) Then Return "F"c
        Return "S"c
    End Function

    Private Sub EscribirColumnas(w As BinaryWriter, pNombres As String(), pTipos As String())
        w.Write(CByte(&H81)) : w.Write(CUShort(pNombres.Length))
        For i = 0 To pNombres.Length - 1
            w.Write(0) : w.Write(CUShort(1))
            Select Case Clase(pTipos(i))
                Case "S"c : w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
                Case "I"c : w.Write(New Byte() {&H26, 4})
                Case "L"c : w.Write(New Byte() {&H26, 8})
                Case "F"c : w.Write(New Byte() {&H6D, 8})
                Case "D"c : w.Write(New Byte() {&H6F, 8})
            End Select
            EscribirBVarchar(w, pNombres(i))
        Next
    End Sub

    Private Sub EscribirValor(w As BinaryWriter, pTipo As String, pValor As Object)
        Dim lClase = Clase(pTipo)
        If TypeOf pValor Is DBNull Then
            If lClase = "S"c Then w.Write(UShort.MaxValue) Else w.Write(CByte(0))
            Return
        End If
        Select Case lClase
            Case "S"c
                Dim lBytes = Encoding.Unicode.GetBytes(Convert.ToString(pValor, Invariante))
                w.Write(CUShort(lBytes.Length)) : w.Write(lBytes)
            Case "I"c : w.Write(CByte(4)) : w.Write(Convert.ToInt32(pValor))
            Case "L"c : w.Write(CByte(8)) : w.Write(Convert.ToInt64(pValor))
            Case "F"c : w.Write(CByte(8)) : w.Write(Convert.ToDouble(pValor, Invariante))
            Case "D"c
                Dim lFecha = DateTime.Parse(Convert.ToString(pValor, Invariante), Invariante)
                w.Write(CByte(8)) : w.Write((lFecha.Date - New DateTime(1900, 1, 1)).Days)
                w.Write(CUInt(Math.Round(lFecha.TimeOfDay.TotalMilliseconds * 0.3)))
        End Select
    End Sub

    Private Sub EscribirBVarchar(w As BinaryWriter, pTexto As String)
        w.Write(CByte(pTexto.Length)) : w.Write(Encoding.Unicode.GetBytes(pTexto))
    End Sub

    Private Sub EscribirDone(w As BinaryWriter, pToken As Integer, pEstado As Integer, pFilas As Long)
        w.Write(CByte(pToken)) : w.Write(CUShort(pEstado)) : w.Write(CUShort(&HC1)) : w.Write(pFilas)
    End Sub
End Module
