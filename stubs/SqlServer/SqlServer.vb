''' <summary>
''' Stand-in for Microsoft SQL Server, which this machine can't have; it is not SQL Server. It
''' listens on 127.0.0.1 port 1433, speaks just enough TDS for Mono's SqlClient, accepts any login
''' without checking it, and runs the two statements Form1 sends on tables seeded from a data file:
''' a line "[database.table]", then a line of column names, then a line per row, values split by |.
''' </summary>
Public Module SqlServer

    ' "database.table" -> its rows, the first holding the column names; every value is text.
    Public ReadOnly Tables As New Dictionary(Of String, List(Of String()))(StringComparer.OrdinalIgnoreCase)
    ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Sub Main(ByVal args As String())
        Dim rows As List(Of String()) = Nothing
        For Each line In File.ReadAllLines(args(0))
            If line.StartsWith("[") Then
                rows = New List(Of String())
                Tables(line.Trim("["c, "]"c)) = rows
            ElseIf line.Trim() <> "" Then
                rows.Add(line.Split("|"c))
            End If
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1:1433")
        Do
            Dim connection As New Thread(AddressOf Serve)
            connection.IsBackground = True
            connection.Start(listener.AcceptTcpClient())
        Loop
    End Sub

    Sub Serve(ByVal client As Object)
        Dim s As Stream = CType(client, TcpClient).GetStream()
        Dim database As String = ""
        Try
            Do
                Dim type As Byte
                Dim m = ReadMessage(s, type)
                Dim w As New BinaryWriter(New MemoryStream)
                Select Case type
                    Case &H12 ' PRELOGIN: VERSION, then ENCRYPTION not supported
                        w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 9, 0, 0, 0, 0, 0, 2})
                    Case &H10 ' LOGIN7: the database name's offset and length sit at bytes 68-71
                        database = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), 2 * BitConverter.ToUInt16(m, 70))
                        w.Write(New Byte() {&HE3, 8, 0, 7, 5}) : w.Write(Collation) : w.Write(CByte(0))
                        w.Write(CByte(&HAD)) : w.Write(CShort(28)) : w.Write(New Byte() {1, &H74, 0, 0, 4})
                        BVarChar(w, "SqlServer") : w.Write(New Byte() {9, 0, 0, 0})
                        Done(w, &HFD, -1)
                    Case 1 ' SQL batch: ALL_HEADERS, then the statement
                        Dim start = BitConverter.ToInt32(m, 0)
                        Run(w, database, Encoding.Unicode.GetString(m, start, m.Length - start), Nothing, &HFD)
                    Case 3 ' RPC sp_executesql: ALL_HEADERS, proc id, flags, then NVARCHAR parameters
                        Dim p = BitConverter.ToInt32(m, 0) + 6
                        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        Dim sql As String = Nothing
                        While p < m.Length
                            Dim name = Encoding.Unicode.GetString(m, p + 1, 2 * m(p))
                            p += 2 * m(p) + 10 ' name, status, type, max length, collation
                            Dim length = BitConverter.ToUInt16(m, p)
                            Dim value = Encoding.Unicode.GetString(m, p + 2, length)
                            p += 2 + length
                            If sql Is Nothing Then sql = value Else values(name) = value
                        End While
                        Run(w, database, sql, values, &HFF)
                        w.Write(New Byte() {&H79, 0, 0, 0, 0})
                        Done(w, &HFE, -1)
                    Case Else
                        Throw New NotSupportedException("TDS message type " & type)
                End Select
                Send(s, 4, CType(w.BaseStream, MemoryStream).ToArray())
            Loop
        Catch ex As Exception
            ' Any failure, such as an unknown message type, an unknown table or an unsupported
            ' statement, closes the whole connection here; SQL Server would instead answer with an
            ' ERROR token and keep the session open.
            If Not TypeOf ex Is EndOfStreamException Then Console.WriteLine(ex.Message)
            s.Close()
        End Try
    End Sub

    ''' <summary>Runs sql on database and writes its answer, ending with the token doneToken.</summary>
    Sub Run(ByVal w As BinaryWriter, ByVal database As String, ByVal sql As String, ByVal values As Dictionary(Of String, String), ByVal doneToken As Byte)
        Console.WriteLine(database & ": " & sql)
        ' Only these two statement shapes are recognised, each matched against the whole text; SQL
        ' Server would run any T-SQL, but here an extra clause, a trailing semicolon or any other
        ' statement falls through to the NotSupportedException below.
        Dim sel = Regex.Match(sql, "^SELECT \* FROM\s+(\w+)\s+WHERE\s+(\w+)\s*<\s*DATEADD\(\s*MINUTE\s*,\s*(-?\d+)\s*,\s*GETDATE\(\)\s*\)$", RegexOptions.IgnoreCase)
        Dim upd = Regex.Match(sql, "^UPDATE\s+(\w+)\s+SET\s+(\w+)\s*=\s*\2\s*\+\s*(@\w+)\s+WHERE\s+(\w+)\s*=\s*(@\w+)$", RegexOptions.IgnoreCase)
        Dim count = 0
        SyncLock Tables
            If sel.Success Then
                Dim rows = Tables(database & "." & sel.Groups(1).Value)
                Dim c = Column(rows, sel.Groups(2).Value)
                Dim before = Date.Now.AddMinutes(CInt(sel.Groups(3).Value))
                w.Write(CByte(&H81)) : w.Write(CShort(rows(0).Length))
                For Each name In rows(0)
                    ' Every column is described as NVARCHAR(4000) and sent as text, whereas SQL
                    ' Server would report each column's own type, such as datetime or int.
                    w.Write(0) : w.Write(CShort(1)) : w.Write(CByte(&HE7)) : w.Write(CShort(8000)) : w.Write(Collation)
                    BVarChar(w, name)
                Next
                For Each row In rows.Skip(1).Where(Function(r) Date.Parse(r(c)) < before)
                    w.Write(CByte(&HD1))
                    For Each value In row
                        w.Write(CShort(2 * value.Length)) : w.Write(Encoding.Unicode.GetBytes(value))
                    Next
                    count += 1
                Next
            ElseIf upd.Success Then
                Dim rows = Tables(database & "." & upd.Groups(1).Value)
                Dim c = Column(rows, upd.Groups(2).Value)
                Dim k = Column(rows, upd.Groups(4).Value)
                For Each row In rows.Skip(1).Where(Function(r) r(k).Equals(values(upd.Groups(5).Value), StringComparison.OrdinalIgnoreCase))
                    Dim old = row(c)
                    row(c) = (CLng(old) + CLng(values(upd.Groups(3).Value))).ToString()
                    Console.WriteLine("  " & upd.Groups(1).Value & " " & row(k) & ": " & rows(0)(c) & " " & old & " -> " & row(c))
                    count += 1
                Next
            Else
                Throw New NotSupportedException("Statement not supported: " & sql)
            End If
        End SyncLock
        Console.WriteLine("  " & count & " row(s)")
        Done(w, doneToken, count)
    End Sub

    Function Column(ByVal rows As List(Of String()), ByVal name As String) As Integer
        Return Array.FindIndex(rows(0), Function(c) c.Equals(name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>DONE, DONEINPROC or DONEPROC, with the row count unless count is -1.</summary>
    Sub Done(ByVal w As BinaryWriter, ByVal token As Byte, ByVal count As Long)
        w.Write(token) : w.Write(CShort(If(count < 0, 0, &H10))) : w.Write(CShort(0)) : w.Write(Math.Max(count, 0))
    End Sub

    Sub BVarChar(ByVal w As BinaryWriter, ByVal text As String)
        w.Write(CByte(text.Length)) : w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Function ReadMessage(ByVal s As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            ReadFull(s, header)
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            ReadFull(s, body)
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Sub ReadFull(ByVal s As Stream, ByVal buffer As Byte())
        Dim i = 0
        While i < buffer.Length
            Dim n = s.Read(buffer, i, buffer.Length - i)
            If n = 0 Then Throw New EndOfStreamException()
            i += n
        End While
    End Sub

    Sub Send(ByVal s As Stream, ByVal type As Byte, ByVal data As Byte())
        Dim i = 0
        Do
            Dim n = Math.Min(4088, data.Length - i)
            Dim header As Byte() = {type, If(i + n = data.Length, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 0, 1, 0}
            s.Write(header, 0, 8) : s.Write(data, i, n)
            i += n
        Loop Until i = data.Length
    End Sub

End Module
