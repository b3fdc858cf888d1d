' Part of the stand-in for SQL Server (stubs/SqlServer), not the real server: one client's TDS session.
' PRELOGIN (no encryption), LOGIN7, SQL batches and RPC calls (sp_executesql or a procedure by name,
' nvarchar and int parameters); results as COLMETADATA, ROW and DONE tokens, errors as ERROR tokens.
Public Class TdsSession
    'SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly stream As NetworkStream
    Private ReadOnly output As New MemoryStream
    Private ReadOnly w As New BinaryWriter(output)
    Private conn As NpgsqlConnection
    Private packetSize As Integer = 4096

    Public Sub New(stream As NetworkStream)
        Me.stream = stream
    End Sub

    Public Sub Serve()
        Try
            Do
                Dim type As Byte
                Dim payload = ReadMessage(type)
                If payload Is Nothing Then Exit Do
                Select Case type
                    Case &H12 'PRELOGIN: version 16.0, encryption not supported, instance ok, no MARS
                        w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                                            16, 0, 0, 0, 0, 0, 2, 0, 0})
                    Case &H10
                        Login(payload)
                    Case &H1 'SQL batch after its ALL_HEADERS
                        Dim headers = BitConverter.ToInt32(payload, 0)
                        Dim sql = Encoding.Unicode.GetString(payload, headers, payload.Length - headers)
                        Run(Function() TSql.Execute(conn, sql, New Dictionary(Of String, Object)), &HFD, &HFD)
                    Case &H3
                        Rpc(payload)
                    Case &H6 'attention
                        Done(&HFD, &H20, 0)
                End Select
                Send()
            Loop
        Catch ex As Exception 'the client is dropped
            Console.Error.WriteLine(ex.Message)
        Finally
            stream.Dispose()
            conn?.Dispose()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If stream.ReadAtLeast(header, 8, False) < 8 Then Return Nothing
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If stream.ReadAtLeast(body, body.Length, False) < body.Length Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    'What the tokens written so far make, in packets of the negotiated size
    Private Sub Send()
        Dim data = output.ToArray()
        output.SetLength(0)
        Dim offset = 0, id = 1, last = False
        Do
            Dim size = Math.Min(packetSize - 8, data.Length - offset)
            last = offset + size = data.Length
            stream.Write(New Byte() {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, id Mod 256, 0})
            stream.Write(data, offset, size)
            offset += size
            id += 1
        Loop Until last
    End Sub

    Private Sub Login(payload As Byte())
        ' The credentials in LOGIN7 are never read. Any user name and password gets a session and
        ' its own PostgreSQL connection, whereas real SQL Server checks them and can refuse the
        ' login.
        packetSize = BitConverter.ToInt32(payload, 8)
        If packetSize < 512 Then packetSize = 4096
        conn = New NpgsqlConnection(PostgresConnection)
        conn.Open()
        Token(&HE3, Sub(t)
                        t.Write(CByte(1))
                        BVarChar(t, "master")
                        BVarChar(t, "master")
                    End Sub)
        Token(&HE3, Sub(t)
                        t.Write(New Byte() {7, 5})
                        t.Write(Collation)
                        t.Write(CByte(0))
                    End Sub)
        Token(&HE3, Sub(t)
                        t.Write(CByte(4))
                        BVarChar(t, CStr(packetSize))
                        BVarChar(t, "4096")
                    End Sub)
        Token(&HAD, Sub(t) 'LOGINACK: TDS 7.4
                        t.Write(New Byte() {1, &H74, 0, 0, 4})
                        BVarChar(t, "SQL Server stand-in")
                        t.Write(New Byte() {16, 0, 0, 0})
                    End Sub)
        Done(&HFD, 0, 0)
    End Sub

    Private Sub Rpc(payload As Byte())
        Run(Function()
                Dim r As New BinaryReader(New MemoryStream(payload))
                r.BaseStream.Position = r.ReadInt32() 'past ALL_HEADERS
                Dim nameLength = r.ReadUInt16()
                Dim name As String = Nothing
                If nameLength = &HFFFF Then
                    r.ReadUInt16() 'ProcID: sp_executesql, whose first parameter is the statement
                Else
                    name = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
                End If
                r.ReadUInt16() 'option flags
                Dim values As New List(Of Object)
                Dim params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                While r.BaseStream.Position < r.BaseStream.Length
                    Dim paramName = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                    r.ReadByte() 'status
                    values.Add(ReadValue(r))
                    If paramName <> "" Then params(paramName) = values.Last
                End While
                Return If(name Is Nothing, TSql.Execute(conn, CStr(values(0)), params), TSql.CallProcedure(conn, name, params))
            End Function, &HFE, &HFF)
    End Sub

    Private Shared Function ReadValue(r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &H26 'INTN
                r.ReadByte()
                Dim b = r.ReadBytes(r.ReadByte())
                Select Case b.Length
                    Case 0 : Return DBNull.Value
                    Case 1 : Return b(0)
                    Case 2 : Return BitConverter.ToInt16(b)
                    Case 4 : Return BitConverter.ToInt32(b)
                    Case Else : Return BitConverter.ToInt64(b)
                End Select
            Case &HE7, &HEF 'NVARCHAR, NCHAR
                Dim max = r.ReadUInt16()
                r.ReadBytes(5)
                If max <> &HFFFF Then
                    Dim length = r.ReadUInt16()
                    Return If(length = &HFFFF, DBNull.Value, Encoding.Unicode.GetString(r.ReadBytes(length)))
                End If
                If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
                Dim text As New MemoryStream
                Do
                    Dim chunk = r.ReadUInt32()
                    If chunk = 0 Then Exit Do
                    text.Write(r.ReadBytes(CInt(chunk)))
                Loop
                Return Encoding.Unicode.GetString(text.ToArray())
            Case Else
                ' Parameters of other TDS types, such as bit or datetime, fail the call here,
                ' whereas real SQL Server accepts them.
                Throw New NotSupportedException("The stand-in takes no parameter of TDS type 0x" & type.ToString("X2") & ".")
        End Select
    End Function

    'Runs a query, writing each result set and then the final DONE token, or the error
    Private Sub Run(query As Func(Of NpgsqlDataReader), final As Byte, inner As Byte)
        Try
            Using reader = query()
                Dim sets = 0
                Do
                    If reader.FieldCount > 0 Then
                        Done(inner, &H11, WriteResult(reader))
                        sets += 1
                    End If
                Loop While reader.NextResult()
                If sets > 0 OrElse reader.RecordsAffected < 0 Then
                    Done(final, 0, 0)
                Else
                    Done(final, &H10, reader.RecordsAffected)
                End If
            End Using
        Catch ex As Exception
            Token(&HAA, Sub(t)
                            ' Every failure is reported as error 50000, state 1, class 16 with the
                            ' exception's text, whatever went wrong. Real SQL Server sends each
                            ' error's own number, state and severity.
                            t.Write(50000)
                            t.Write(New Byte() {1, 16})
                            t.Write(CUShort(ex.Message.Length))
                            t.Write(Encoding.Unicode.GetBytes(ex.Message))
                            BVarChar(t, "SqlServer")
                            BVarChar(t, "")
                            t.Write(1)
                        End Sub)
            Done(final, 2, 0)
        End Try
    End Sub

    'COLMETADATA and a ROW token for each row; returns the count of rows
    Private Function WriteResult(reader As NpgsqlDataReader) As Long
        Dim types(reader.FieldCount - 1) As Type
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For i = 0 To reader.FieldCount - 1
            types(i) = reader.GetFieldType(i)
            w.Write(0)
            w.Write(CUShort(1)) 'nullable
            Select Case Type.GetTypeCode(types(i))
                Case TypeCode.Int16 : w.Write(New Byte() {&H26, 2})
                Case TypeCode.Int32 : w.Write(New Byte() {&H26, 4})
                Case TypeCode.Int64 : w.Write(New Byte() {&H26, 8})
                Case TypeCode.Boolean : w.Write(New Byte() {&H68, 1})
                ' Every decimal column is described as 8-byte money, so its values are rounded to
                ' four places. Real SQL Server sends decimal and numeric columns with their own
                ' precision and scale.
                Case TypeCode.Decimal : w.Write(New Byte() {&H6E, 8}) 'money
                Case TypeCode.Double, TypeCode.Single : w.Write(New Byte() {&H6D, 8})
                Case TypeCode.DateTime : w.Write(New Byte() {&H6F, 8})
                Case Else
                    If types(i) Is GetType(TimeSpan) Then
                        w.Write(New Byte() {&H29, 7})
                    Else
                        ' Any type not listed above, such as a GUID or bytes, goes out as
                        ' nvarchar(max) text. Real SQL Server sends such a column in its own type.
                        w.Write(New Byte() {&HE7, &HFF, &HFF}) 'nvarchar(max)
                        w.Write(Collation)
                    End If
            End Select
            BVarChar(w, reader.GetName(i))
        Next
        Dim rows = 0L
        While reader.Read()
            w.Write(CByte(&HD1))
            For i = 0 To types.Length - 1
                WriteValue(types(i), reader.GetValue(i))
            Next
            rows += 1
        End While
        Return rows
    End Function

    Private Sub WriteValue(fieldType As Type, value As Object)
        Dim text = Type.GetTypeCode(fieldType) = TypeCode.String OrElse Type.GetTypeCode(fieldType) = TypeCode.Object AndAlso fieldType IsNot GetType(TimeSpan)
        If IsDBNull(value) Then
            If text Then w.Write(ULong.MaxValue) Else w.Write(CByte(0))
            Return
        End If
        Select Case Type.GetTypeCode(fieldType)
            Case TypeCode.Int16
                w.Write(CByte(2))
                w.Write(CShort(value))
            Case TypeCode.Int32
                w.Write(CByte(4))
                w.Write(CInt(value))
            Case TypeCode.Int64
                w.Write(CByte(8))
                w.Write(CLng(value))
            Case TypeCode.Boolean
                w.Write(New Byte() {1, If(CBool(value), 1, 0)})
            Case TypeCode.Decimal 'ten-thousandths, the high half first
                Dim money = CLng(Decimal.Round(CDec(value) * 10000D))
                w.Write(CByte(8))
                w.Write(CInt(money >> 32))
                w.Write(CUInt(money And &HFFFFFFFFL))
            Case TypeCode.Double, TypeCode.Single
                w.Write(CByte(8))
                w.Write(CDbl(value))
            Case TypeCode.DateTime 'days since 1900 and three-hundredths of a second
                Dim d = CDate(value)
                w.Write(CByte(8))
                w.Write(CInt((d.Date - New Date(1900, 1, 1)).TotalDays))
                w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                If text Then 'PLP: total length, one chunk, terminator
                    Dim b = Encoding.Unicode.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture))
                    w.Write(CULng(b.Length))
                    If b.Length > 0 Then
                        w.Write(b.Length)
                        w.Write(b)
                    End If
                    w.Write(0)
                Else 'time(7): five bytes of 100 ns ticks
                    w.Write(CByte(5))
                    w.Write(BitConverter.GetBytes(CType(value, TimeSpan).Ticks), 0, 5)
                End If
        End Select
    End Sub

    Private Sub Done(token As Byte, status As Integer, count As Long)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(CUShort(0))
        w.Write(count)
    End Sub

    Private Sub Token(type As Byte, body As Action(Of BinaryWriter))
        Dim data As New MemoryStream
        body(New BinaryWriter(data))
        w.Write(type)
        w.Write(CUShort(data.Length))
        w.Write(data.ToArray())
    End Sub

    Private Shared Sub BVarChar(t As BinaryWriter, s As String)
        t.Write(CByte(s.Length))
        t.Write(Encoding.Unicode.GetBytes(s))
    End Sub
End Class
