' Part of the SQL Server stand-in (see Program.vb): one client connection, from prelogin to close.
' Each login opens a MariaDB connection with the login's user, password and database; each RPC call
' becomes CALL proc(...) there, and its result sets and errors go back as TDS tokens.
Public Class TdsSession
    Private Shared ReadOnly Unicode As Encoding = Encoding.Unicode
    ' SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly mariadbHost As String
    Private ReadOnly mariadbPort As Integer
    Private db As MySqlConnection
    Private packetSize As Integer = 4096

    Public Sub New(client As TcpClient, mariadbHost As String, mariadbPort As Integer)
        Me.client = client
        Me.stream = client.GetStream()
        Me.mariadbHost = mariadbHost
        Me.mariadbPort = mariadbPort
    End Sub

    Public Sub Serve()
        Try
            Do
                Dim type As Byte
                Dim data As Byte() = ReadMessage(type)
                If data Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : Send(PreloginResponse())
                    Case &H10 : Send(Login(data))
                    Case &H3 : Send(Rpc(data))
                    Case &H6 : Send(Tokens(Sub(w) Done(w, &HFD, &H20, 0)))
                    ' Any other request, a SQL batch included, gets this error here, while SQL
                    ' Server would run a batch.
                    Case Else : Send(ErrorTokens(0, "Only RPC calls of stored procedures are served here."))
                End Select
            Loop
        Catch ex As IOException
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    ' A message is one or more packets; the last has bit 1 of its status set. The reset flag (8) of a
    ' pooled connection's first request needs nothing here.
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadExactly(header) Then Return Nothing
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadExactly(body) Then Return Nothing
            message.Write(body, 0, body.Length)
            If (header(1) And 1) = 1 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(buffer As Byte()) As Boolean
        Dim offset As Integer = 0
        While offset < buffer.Length
            Dim count As Integer = stream.Read(buffer, offset, buffer.Length - offset)
            If count = 0 Then Return False
            offset += count
        End While
        Return True
    End Function

    Private Sub Send(payload As Byte())
        Dim offset As Integer = 0
        Dim packetId As Integer = 1
        Do
            Dim size As Integer = Math.Min(packetSize - 8, payload.Length - offset)
            Dim last As Boolean = offset + size = payload.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, 1, 0)
            packet(2) = (size + 8) >> 8
            packet(3) = (size + 8) And &HFF
            packet(6) = packetId And &HFF
            Array.Copy(payload, offset, packet, 8, size)
            stream.Write(packet, 0, packet.Length)
            offset += size
            packetId += 1
            If last Then Exit Do
        Loop
    End Sub

    ' Options: version, encryption (2: not supported), instance (0: found), thread id, MARS (off).
    Private Shared Function PreloginResponse() As Byte()
        Dim values As Byte()() = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim head As New MemoryStream()
        Dim body As New MemoryStream()
        Dim offset As Integer = values.Length * 5 + 1
        For i As Integer = 0 To values.Length - 1
            head.Write(New Byte() {i, offset >> 8, offset And &HFF, 0, values(i).Length}, 0, 5)
            body.Write(values(i), 0, values(i).Length)
            offset += values(i).Length
        Next
        head.WriteByte(&HFF)
        body.WriteTo(head)
        Return head.ToArray()
    End Function

    ''' <summary>
    ''' The user and password go to MariaDB unchecked. A refused login answers 18456 with MariaDB's
    ''' reason appended, whereas SQL Server checks its own logins and tells the client only that
    ''' login failed.
    ''' </summary>
    Private Function Login(data As Byte()) As Byte()
        Dim version As Byte() = BitConverter.GetBytes(BitConverter.ToUInt32(data, 4))
        Array.Reverse(version)
        packetSize = BitConverter.ToInt32(data, 8)
        Dim user As String = LoginText(data, 40, False)
        Dim database As String = LoginText(data, 68, False)
        Dim settings As New MySqlConnectionStringBuilder()
        settings.Server = mariadbHost
        settings.Port = mariadbPort
        settings.UserID = user
        settings.Password = LoginText(data, 44, True)
        settings.Database = database
        Try
            db = New MySqlConnection(settings.ConnectionString)
            db.Open()
        Catch ex As MySqlException
            Return ErrorTokens(18456, "Login failed for user '" & user & "'. " & ex.Message)
        End Try
        Return Tokens(Sub(w)
                          EnvChange(w, 1, database, "")
                          w.Write(CByte(&HE3))
                          w.Write(CUShort(8))
                          w.Write(CByte(7))
                          w.Write(CByte(5))
                          w.Write(Collation)
                          w.Write(CByte(0))
                          EnvChange(w, 4, packetSize.ToString(), packetSize.ToString())
                          Dim program As String = "SQL Server stand-in"
                          w.Write(CByte(&HAD))
                          w.Write(CUShort(10 + program.Length * 2))
                          w.Write(CByte(1))
                          w.Write(version)
                          WriteBVarChar(w, program)
                          w.Write(New Byte() {11, 0, 0, 0})
                          Done(w, &HFD, 0, 0)
                      End Sub)
    End Function

    ' Login7 holds each text as an offset and a length in characters; the password's bytes are
    ' XORed with A5 after their halves were swapped.
    Private Shared Function LoginText(data As Byte(), at As Integer, obfuscated As Boolean) As String
        Dim bytes(BitConverter.ToUInt16(data, at + 2) * 2 - 1) As Byte
        Array.Copy(data, BitConverter.ToUInt16(data, at), bytes, 0, bytes.Length)
        If obfuscated Then
            For i As Integer = 0 To bytes.Length - 1
                Dim b As Integer = bytes(i) Xor &HA5
                bytes(i) = ((b << 4) Or (b >> 4)) And &HFF
            Next
        End If
        Return Unicode.GetString(bytes)
    End Function

    Private Function Rpc(data As Byte()) As Byte()
        Dim pos As Integer = BitConverter.ToInt32(data, 0)
        Dim nameLength As Integer = BitConverter.ToUInt16(data, pos)
        ' A call by procedure id, the form in which SqlClient sends system procedures such as
        ' sp_executesql, is refused here. SQL Server runs it.
        If nameLength = &HFFFF Then Return ErrorTokens(0, "Only named stored procedures are served here.")
        Dim procedure As String = Unicode.GetString(data, pos + 2, nameLength * 2)
        pos += 4 + nameLength * 2
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        While pos < data.Length
            Dim name As String = Unicode.GetString(data, pos + 1, data(pos) * 2).TrimStart("@"c)
            pos += 1 + data(pos) * 2
            Dim status As Byte = data(pos)
            pos += 1
            Dim value As String = ReadValue(data, pos)
            ' Bit 2 of the status marks a parameter sent for its default value.
            values(name) = If((status And 2) = 0, value, Nothing)
        End While
        Return Execute(procedure, values)
    End Function

    ' The client sends the service's values as character types; Nothing is NULL.
    Private Shared Function ReadValue(data As Byte(), ByRef pos As Integer) As String
        Dim type As Byte = data(pos)
        If type <> &HE7 AndAlso type <> &HEF AndAlso type <> &HA7 AndAlso type <> &HAF Then
            Throw New InvalidDataException("The stand-in takes character parameters only, not type " & type)
        End If
        Dim maxLength As Integer = BitConverter.ToUInt16(data, pos + 1)
        pos += 8
        Dim bytes As New MemoryStream()
        If maxLength = &HFFFF Then
            Dim total As ULong = BitConverter.ToUInt64(data, pos)
            pos += 8
            If total = ULong.MaxValue Then Return Nothing
            Do
                Dim chunk As Integer = BitConverter.ToInt32(data, pos)
                pos += 4 + chunk
                If chunk = 0 Then Exit Do
                bytes.Write(data, pos - chunk, chunk)
            Loop
        Else
            Dim length As Integer = BitConverter.ToUInt16(data, pos)
            pos += 2
            If length = &HFFFF Then Return Nothing
            bytes.Write(data, pos, length)
            pos += length
        End If
        If type = &HE7 OrElse type = &HEF Then Return Unicode.GetString(bytes.ToArray())
        Return Encoding.Latin1.GetString(bytes.ToArray())
    End Function

    ' Places each value by the procedure's declared parameter names; a parameter left out is NULL
    ' and a name the procedure lacks is an error, as on SQL Server.
    Private Function Execute(procedure As String, values As Dictionary(Of String, String)) As Byte()
        Dim output As New MemoryStream()
        Dim w As New BinaryWriter(output)
        Try
            Dim names As New List(Of String)
            Dim types As New List(Of String)
            Using lookup As New MySqlCommand("SELECT PARAMETER_NAME, DATA_TYPE FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA = DATABASE() AND SPECIFIC_NAME = @name AND ROUTINE_TYPE = 'PROCEDURE' ORDER BY ORDINAL_POSITION", db)
                lookup.Parameters.AddWithValue("@name", procedure)
                Using reader As MySqlDataReader = lookup.ExecuteReader()
                    While reader.Read()
                        names.Add(reader.GetString(0))
                        types.Add(reader.GetString(1))
                    End While
                End Using
            End Using
            For Each name As String In values.Keys
                If Not names.Exists(Function(n) n.Equals(name, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New InvalidDataException("@" & name & " is not a parameter for procedure " & procedure & ".")
                End If
            Next
            Dim placeholders As New List(Of String)
            Using command As New MySqlCommand()
                command.Connection = db
                For i As Integer = 0 To names.Count - 1
                    Dim text As String = Nothing
                    ' A declared parameter the call leaves out gets NULL here. SQL Server uses the
                    ' procedure's default or, if it has none, fails the call.
                    values.TryGetValue(names(i), text)
                    command.Parameters.AddWithValue("@p" & i, ToDeclaredType(text, types(i)))
                    placeholders.Add("@p" & i)
                Next
                command.CommandText = "CALL `" & procedure.Replace("`", "") & "`(" & String.Join(",", placeholders) & ")"
                Using reader As MySqlDataReader = command.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then WriteResult(w, reader)
                    Loop While reader.NextResult()
                End Using
            End Using
            ' No output parameter values and no return status token are sent, though SQL Server
            ' sends both after a procedure call.
            Done(w, &HFE, 0, 0)
        Catch ex As Exception When TypeOf ex Is MySqlException OrElse TypeOf ex Is InvalidDataException
            ' Every failure reaches the client as error 50000 with MariaDB's text, not the number
            ' and message SQL Server would give.
            WriteError(w, 50000, ex.Message)
            Done(w, &HFE, 2, 0)
        End Try
        Return output.ToArray()
    End Function

    ' Converts text as SQL Server converts nvarchar to the declared type.
    Private Shared Function ToDeclaredType(text As String, type As String) As Object
        If text Is Nothing Then Return DBNull.Value
        Dim value As String = text.Trim()
        Dim number As Decimal
        Select Case type
            ' A tinyint is treated as bit here, so "5" becomes 1 and "True" is accepted, where SQL
            ' Server keeps 5 and rejects "True".
            Case "tinyint", "bit"
                If value.Equals("True", StringComparison.OrdinalIgnoreCase) Then Return 1
                If value.Equals("False", StringComparison.OrdinalIgnoreCase) OrElse value = "" Then Return 0
                If Decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return If(number <> 0, 1, 0)
            Case "int", "bigint", "smallint", "mediumint"
                Dim whole As Long
                If value = "" Then Return 0
                If Long.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, whole) Then Return whole
            ' An empty text gives 0 here for a decimal, where SQL Server fails the conversion.
            Case "decimal", "double", "float"
                If value = "" Then Return 0
                If Decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
            Case "date", "datetime", "timestamp"
                Dim moment As DateTime
                If value = "" Then Return New DateTime(1900, 1, 1)
                If DateTime.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, moment) Then
                    If moment.Year >= 1753 Then Return moment
                    Throw New InvalidDataException("The conversion of a nvarchar data type to a datetime data type resulted in an out-of-range value.")
                End If
            Case Else
                Return text
        End Select
        Throw New InvalidDataException("Error converting data type nvarchar to " & type & ".")
    End Function

    ' One result set: its columns as SQL Server would type them, its rows, and a DONEINPROC.
    Private Shared Sub WriteResult(w As BinaryWriter, reader As MySqlDataReader)
        Dim columns = reader.GetColumnSchema()
        Dim codes(reader.FieldCount - 1) As TypeCode
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For i As Integer = 0 To reader.FieldCount - 1
            codes(i) = Type.GetTypeCode(reader.GetFieldType(i))
            w.Write(0)
            w.Write(CUShort(1))
            Select Case codes(i)
                Case TypeCode.Boolean
                    w.Write(New Byte() {&H68, 1})
                Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32
                    w.Write(New Byte() {&H26, 4})
                Case TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                    w.Write(New Byte() {&H26, 8})
                Case TypeCode.Decimal
                    w.Write(New Byte() {&H6A, 17, Math.Min(38, If(columns(i).NumericPrecision, 38)), Math.Min(38, If(columns(i).NumericScale, 0))})
                Case TypeCode.Single, TypeCode.Double
                    w.Write(New Byte() {&H6D, 8})
                Case TypeCode.DateTime
                    w.Write(New Byte() {&H6F, 8})
                Case Else
                    w.Write(CByte(&HE7))
                    w.Write(CUShort(8000))
                    w.Write(Collation)
            End Select
            WriteBVarChar(w, reader.GetName(i))
        Next
        Dim count As Long = 0
        While reader.Read()
            w.Write(CByte(&HD1))
            For i As Integer = 0 To reader.FieldCount - 1
                WriteValue(w, codes(i), reader.GetValue(i), Math.Min(38, If(columns(i).NumericScale, 0)))
            Next
            count += 1
        End While
        Done(w, &HFF, &H11, count)
    End Sub

    Private Shared Sub WriteValue(w As BinaryWriter, code As TypeCode, value As Object, scale As Integer)
        Dim isNull As Boolean = TypeOf value Is DBNull
        Select Case code
            Case TypeCode.Boolean, TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32,
                 TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Decimal, TypeCode.Single, TypeCode.Double, TypeCode.DateTime
                If isNull Then
                    w.Write(CByte(0))
                    Return
                End If
        End Select
        Select Case code
            Case TypeCode.Boolean
                w.Write(New Byte() {1, If(CBool(value), 1, 0)})
            Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32
                w.Write(CByte(4))
                w.Write(CInt(value))
            Case TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                w.Write(CByte(8))
                w.Write(CLng(value))
            Case TypeCode.Decimal
                ' Sign, then the value times ten to the column's scale as a 16-byte integer.
                Dim scaled As Decimal = Decimal.Round(CDec(value) * CDec(Math.Pow(10, scale)))
                Dim magnitude(15) As Byte
                Dim bytes As Byte() = New BigInteger(Math.Abs(scaled)).ToByteArray()
                Array.Copy(bytes, magnitude, Math.Min(16, bytes.Length))
                w.Write(New Byte() {17, If(scaled < 0, 0, 1)})
                w.Write(magnitude)
            Case TypeCode.Single, TypeCode.Double
                w.Write(CByte(8))
                w.Write(CDbl(value))
            Case TypeCode.DateTime
                ' Days since 1900-01-01, then three-hundredths of a second since midnight.
                Dim moment As DateTime = CDate(value)
                w.Write(CByte(8))
                w.Write(CInt((moment.Date - New DateTime(1900, 1, 1)).TotalDays))
                w.Write(CInt(Math.Floor(moment.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                If isNull Then
                    w.Write(UShort.MaxValue)
                Else
                    Dim text As String = value.ToString()
                    ' Text beyond 4000 characters is cut off here, while SQL Server sends it
                    ' whole.
                    Dim bytes As Byte() = Unicode.GetBytes(text.Substring(0, Math.Min(4000, text.Length)))
                    w.Write(CUShort(bytes.Length))
                    w.Write(bytes)
                End If
        End Select
    End Sub

    Private Shared Function Tokens(write As Action(Of BinaryWriter)) As Byte()
        Dim output As New MemoryStream()
        write(New BinaryWriter(output))
        Return output.ToArray()
    End Function

    Private Shared Function ErrorTokens(number As Integer, message As String) As Byte()
        Return Tokens(Sub(w)
                          WriteError(w, number, message)
                          Done(w, &HFD, 2, 0)
                      End Sub)
    End Function

    ' An ERROR token of class 16, which the client throws as a SqlException.
    Private Shared Sub WriteError(w As BinaryWriter, number As Integer, message As String)
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + 1 + 4))
        w.Write(number)
        w.Write(New Byte() {1, 16})
        w.Write(CUShort(message.Length))
        w.Write(Unicode.GetBytes(message))
        w.Write(New Byte() {0, 0})
        w.Write(1)
    End Sub

    Private Shared Sub EnvChange(w As BinaryWriter, type As Byte, newValue As String, oldValue As String)
        w.Write(CByte(&HE3))
        w.Write(CUShort(3 + (newValue.Length + oldValue.Length) * 2))
        w.Write(type)
        WriteBVarChar(w, newValue)
        WriteBVarChar(w, oldValue)
    End Sub

    Private Shared Sub WriteBVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Unicode.GetBytes(text))
    End Sub

    ' DONE (FD), DONEPROC (FE) or DONEINPROC (FF): status (1 more, 2 error, 10 count, 20 attention),
    ' current command and row count.
    Private Shared Sub Done(w As BinaryWriter, token As Byte, status As Integer, count As Long)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(CUShort(0))
        w.Write(count)
    End Sub
End Class
