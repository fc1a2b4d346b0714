' Stand-in for SQL Server (a TDS server over SQLite) written for this project's tests and start.
' One client connection: TDS 7.4 messages in, its own SQLite connection, TDS tokens out.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Class Session
    Class Col
        Public Kind As String = "str", P As Byte, S As Byte
    End Class

    Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Shared ReadOnly DateRx As New Regex("^\d{4}-\d\d-\d\d( \d\d:\d\d(:\d\d(\.\d+)?)?)?$")
    Const Opt As RegexOptions = RegexOptions.IgnoreCase
    ReadOnly client As TcpClient
    Dim ns As NetworkStream, db As SqliteConnection, packetSize As Integer = 4096, inTran As Boolean, tranId As Long
    ReadOnly ms As New MemoryStream, w As New BinaryWriter(ms)

    Sub New(c As TcpClient)
        client = c
        client.NoDelay = True
    End Sub

    Sub Run()
        Try
            ns = client.GetStream()
            Do
                Dim type, status As Integer
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                ms.SetLength(0)
                Try
                    ' 0x08 = reset connection (rolls back), 0x10 = reset but keep the transaction.
                    If (status And &H18) <> 0 Then
                        If (status And 8) <> 0 Then EndTran("ROLLBACK")
                        Env(18, {}, {})
                    End If
                    Select Case type
                        Case &H12 : Prelogin()
                        Case &H10 : Login(msg)
                        Case 1
                            Dim h = BitConverter.ToInt32(msg, 0)
                            Execute(Encoding.Unicode.GetString(msg, h, msg.Length - h), Nothing)
                        Case 3 : Rpc(msg)
                        Case &HE : Tm(msg)
                        Case 6 : Done(&HFD, &H20, 0, 0)
                        Case Else : Throw New InvalidDataException("unsupported TDS packet type " & type)
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    SqlError(ex, "")
                    Done(&HFD, 2, 0, 0)
                End Try
                Send()
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim body As New MemoryStream, first = True
        Do
            Dim h = ReadN(8)
            If h Is Nothing Then Return Nothing
            If first Then type = h(0) : status = h(1) : first = False
            Dim b = ReadN(h(2) * 256 + h(3) - 8)
            If b Is Nothing Then Return Nothing
            body.Write(b, 0, b.Length)
            If (h(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Function ReadN(n As Integer) As Byte()
        Dim b(n - 1) As Byte, o = 0
        While o < n
            Dim k = ns.Read(b, o, n - o)
            If k <= 0 Then Return Nothing
            o += k
        End While
        Return b
    End Function

    Sub Send()
        Dim data = ms.ToArray(), o = 0, id = 1
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - o)
            Dim p(n + 7) As Byte
            p(0) = 4 : p(1) = If(o + n >= data.Length, 1, 0) : p(2) = (n + 8) >> 8 : p(3) = (n + 8) And 255
            p(5) = 51 : p(6) = id And 255
            Array.Copy(data, o, p, 8, n)
            ns.Write(p, 0, p.Length)
            o += n : id += 1
        Loop Until o >= data.Length
    End Sub

    Sub WB(v As Integer)
        w.Write(CByte(v And 255))
    End Sub
    Sub WU(v As Integer)
        w.Write(CUShort(v And &HFFFF))
    End Sub
    Sub BVar(s As String)
        WB(s.Length) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub
    ' A token with a USHORT length in front of its body.
    Sub Tok(t As Integer, body As Action)
        WB(t)
        Dim p = ms.Position
        WU(0) : body()
        Dim e = ms.Position
        ms.Position = p : WU(CInt(e - p - 2)) : ms.Position = e
    End Sub
    Sub Env(type As Integer, nv As Byte(), ov As Byte())
        Tok(&HE3, Sub()
                      WB(type) : WB(nv.Length) : w.Write(nv) : WB(ov.Length) : w.Write(ov)
                  End Sub)
    End Sub
    Sub Done(tok As Integer, status As Integer, cmd As Integer, count As Long)
        WB(tok) : WU(status) : WU(cmd) : w.Write(count)
    End Sub
    Sub Err(num As Integer, msg As String)
        Tok(&HAA, Sub()
                      w.Write(num) : WB(1) : WB(16) : WU(msg.Length) : w.Write(Encoding.Unicode.GetBytes(msg))
                      BVar("KUSTO") : BVar("") : w.Write(1)
                  End Sub)
    End Sub

    Sub Prelogin()
        Dim opts = New Byte()() {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}} ' version, no encryption, instance, thread, MARS
        Dim off = opts.Length * 5 + 1
        For i = 0 To opts.Length - 1
            WB(i) : WB(off >> 8) : WB(off) : WB(0) : WB(opts(i).Length)
            off += opts(i).Length
        Next
        WB(&HFF)
        For Each o In opts : w.Write(o) : Next
    End Sub

    Sub Login(m As Byte())
        Dim size = BitConverter.ToInt32(m, 8)
        If size >= 512 AndAlso size <= 32767 Then packetSize = size
        Dim dbName = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), 2 * BitConverter.ToUInt16(m, 70))
        db = OpenDb()
        Tok(&HE3, Sub()
                      WB(1) : BVar(If(dbName = "", "Kusto", dbName)) : BVar("master")
                  End Sub)
        Env(7, Collation, {})
        Tok(&HAD, Sub()
                      WB(1) : w.Write(New Byte() {&H74, 0, 0, 4}) : BVar("Microsoft SQL Server") : w.Write(New Byte() {15, 0, 7, 208})
                  End Sub)
        Tok(&HE3, Sub()
                      WB(4) : BVar(packetSize.ToString()) : BVar("4096")
                  End Sub)
        Done(&HFD, 0, 0, 0)
    End Sub

    ' Transaction manager: 5 begin, 7 commit, 8 rollback. BEGIN IMMEDIATE takes SQLite's write
    ' lock at once, so two transactions wait for each other instead of failing later.
    Sub Tm(m As Byte())
        Dim req = BitConverter.ToUInt16(m, BitConverter.ToInt32(m, 0))
        If req = 5 Then
            If Not inTran Then Exec(db, "BEGIN IMMEDIATE") : inTran = True
            tranId += 1
            Env(8, BitConverter.GetBytes(tranId), {})
        ElseIf req = 7 OrElse req = 8 Then
            EndTran(If(req = 7, "COMMIT", "ROLLBACK"))
            Env(If(req = 7, 9, 10), {}, BitConverter.GetBytes(tranId))
        End If
        Done(&HFD, 0, 0, 0)
    End Sub

    Sub EndTran(sql As String)
        If inTran Then inTran = False : Exec(db, sql)
    End Sub

    Sub Rpc(m As Byte())
        Dim r As New BinaryReader(New MemoryStream(m))
        r.BaseStream.Position = BitConverter.ToInt32(m, 0)
        Dim n = r.ReadUInt16(), proc As String
        proc = If(n = &HFFFF, r.ReadUInt16().ToString(), Encoding.Unicode.GetString(r.ReadBytes(2 * n)))
        r.ReadUInt16()
        Dim names As New List(Of String), vals As New List(Of Object)
        While r.BaseStream.Position < m.Length
            names.Add(Encoding.Unicode.GetString(r.ReadBytes(2 * r.ReadByte())))
            r.ReadByte()
            vals.Add(ReadValue(r))
        End While
        If proc <> "10" AndAlso Not proc.ToLower().EndsWith("sp_executesql") Then Throw New NotSupportedException("only sp_executesql is supported, not " & proc)
        Dim prms As New List(Of SqliteParameter)
        For i = 2 To names.Count - 1
            prms.Add(New SqliteParameter(names(i), ToDb(vals(i))))
        Next
        Execute(CStr(vals(0)), prms)
    End Sub

    Shared Function ToDb(v As Object) As Object
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Decimal Then Return Convert.ToDouble(v)
        Return v
    End Function

    ' One RPC parameter value: TYPE_INFO then the value.
    Shared Function ReadValue(r As BinaryReader) As Object
        Dim t = r.ReadByte(), n As Integer, b As Byte()
        Select Case t
            Case &H26, &H68, &H6D, &H6F ' INTN BITN FLTN DATETIMN
                r.ReadByte() : n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                b = r.ReadBytes(n)
                Select Case t
                    Case &H26 : Return If(n = 4, BitConverter.ToInt32(b, 0), BitConverter.ToInt64(b, 0))
                    Case &H68 : Return b(0) <> 0
                    Case &H6D : Return BitConverter.ToDouble(b, 0)
                End Select
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddTicks(CLng(Math.Round(BitConverter.ToUInt32(b, 4) * 10000000.0 / 300)))
            Case &H6A, &H6C ' DECIMALN NUMERICN
                r.ReadByte() : r.ReadByte()
                Dim scale = r.ReadByte()
                n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim sign = r.ReadByte()
                b = New Byte(15) {}
                r.ReadBytes(n - 1).CopyTo(b, 0)
                Return New Decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), sign = 0, scale)
            Case &H2A ' DATETIME2N
                Dim scale = r.ReadByte()
                n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                b = r.ReadBytes(n)
                Dim ticks = 0L
                For i = n - 4 To 0 Step -1 : ticks = ticks * 256 + b(i) : Next
                Return New DateTime(0).AddDays(b(n - 3) + b(n - 2) * 256 + b(n - 1) * 65536).AddTicks(ticks * CLng(10 ^ (7 - scale)))
            Case &HE7, &HEF, &HA5, &HAD ' NVARCHAR NCHAR VARBINARY BINARY
                Dim max = r.ReadUInt16()
                If t <> &HA5 AndAlso t <> &HAD Then r.ReadBytes(5)
                If max = &HFFFF Then
                    If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
                    Dim acc As New MemoryStream
                    Do
                        n = r.ReadInt32()
                        If n = 0 Then Exit Do
                        acc.Write(r.ReadBytes(n), 0, n)
                    Loop
                    b = acc.ToArray()
                Else
                    n = r.ReadUInt16()
                    If n = &HFFFF Then Return DBNull.Value
                    b = r.ReadBytes(n)
                End If
                If t = &HA5 OrElse t = &HAD Then Return b
                Return Encoding.Unicode.GetString(b)
        End Select
        Throw New NotSupportedException("unsupported TDS parameter type 0x" & t.ToString("X2"))
    End Function

    ' Runs a batch statement by statement: each result set or row count in order, then DONE
    ' (batch) or RETURNSTATUS + DONEPROC (RPC). The first error ends the batch.
    Sub Execute(sql As String, prms As List(Of SqliteParameter))
        Dim rpc = prms IsNot Nothing, failed = False
        Dim sts = SplitStatements(Translate(sql, False))
        For i = 0 To sts.Count - 1
            Dim mark = ms.Length
            Try
                Statement(sts(i), prms, If(rpc, &HFF, &HFD), If(rpc OrElse i < sts.Count - 1, 1, 0))
            Catch ex As Exception
                ms.SetLength(mark) : ms.Position = mark
                SqlError(ex, sql)
                failed = True
                Exit For
            End Try
        Next
        If rpc Then
            WB(&H79) : w.Write(0)
            Done(&HFE, If(failed, 2, 0), 0, 0)
        ElseIf failed OrElse sts.Count = 0 Then
            Done(&HFD, If(failed, 2, 0), 0, 0)
        End If
    End Sub

    Sub Statement(st As String, prms As List(Of SqliteParameter), tok As Integer, more As Integer)
        Dim verb = Regex.Match(st, "^\s*(\w+)").Groups(1).Value.ToUpper()
        Using cmd = db.CreateCommand()
            cmd.CommandText = st
            cmd.CommandTimeout = 30
            If prms IsNot Nothing Then
                For Each p In prms
                    If Regex.IsMatch(st, Regex.Escape(p.ParameterName) & "\b", Opt) Then cmd.Parameters.Add(New SqliteParameter(p.ParameterName, p.Value))
                Next
            End If
            Using rd = cmd.ExecuteReader()
                Dim n = rd.FieldCount
                If n = 0 Then
                    Dim code = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, verb)
                    If code < 0 Then Done(tok, more, 0, 0) Else Done(tok, more Or &H10, &HC3 + code, rd.RecordsAffected)
                    Return
                End If
                Dim decl(n - 1) As String, rows As New List(Of Object())
                For c = 0 To n - 1 : decl(c) = rd.GetDataTypeName(c) : Next
                While rd.Read()
                    Dim v(n - 1) As Object
                    For c = 0 To n - 1 : v(c) = rd.GetValue(c) : Next
                    rows.Add(v)
                End While
                Dim cols(n - 1) As Col
                WB(&H81) : WU(n)
                For c = 0 To n - 1
                    Dim k = c
                    If decl(c) = "INTEGER" AndAlso BigIds.Contains(rd.GetName(c)) Then decl(c) = "bigint"
                    cols(c) = ColType(decl(c), rows.Select(Function(x) x(k)).Where(Function(x) Not IsDBNull(x)).ToList())
                    Dim name = rd.GetName(c)
                    If decl(c) = "" AndAlso name.Contains("(") Then name = ""
                    w.Write(0) : WU(1) ' user type, flags (nullable)
                    Select Case cols(c).Kind
                        Case "int" : WB(&H26) : WB(4)
                        Case "bigint" : WB(&H26) : WB(8)
                        Case "bit" : WB(&H68) : WB(1)
                        Case "float" : WB(&H6D) : WB(8)
                        Case "date" : WB(&H6F) : WB(8)
                        Case "dec" : WB(&H6A) : WB(DecLen(cols(c).P)) : WB(cols(c).P) : WB(cols(c).S)
                        Case "ts" : WB(&HAD) : WU(8)
                        Case Else : WB(&HE7) : WU(&HFFFF) : w.Write(Collation)
                    End Select
                    BVar(name)
                Next
                For Each v In rows
                    WB(&HD1)
                    For c = 0 To n - 1 : WriteValue(cols(c), v(c)) : Next
                Next
                Done(tok, more Or &H10, &HC1, rows.Count)
            End Using
        End Using
    End Sub

    Shared Function DecLen(p As Integer) As Integer
        Return If(p <= 9, 5, If(p <= 19, 9, If(p <= 28, 13, 17)))
    End Function

    ' SQL Server type from SQLite's declared type; an expression column takes its values' type.
    Shared Function ColType(decl As String, vals As List(Of Object)) As Col
        Dim c As New Col, d = decl.ToLower()
        Dim m = Regex.Match(d, "\((\d+)\s*(?:,\s*(\d+))?\)")
        If d.StartsWith("bigint") Then
            c.Kind = "bigint"
        ElseIf d.Contains("int") Then
            c.Kind = "int"
        ElseIf d = "bit" Then
            c.Kind = "bit"
        ElseIf d.StartsWith("decimal") Then
            c.Kind = "dec" : c.P = If(m.Success, CInt(m.Groups(1).Value), 19) : c.S = If(m.Groups(2).Success, CInt(m.Groups(2).Value), 0)
        ElseIf Regex.IsMatch(d, "float|real") Then
            c.Kind = "float"
        ElseIf d = "rowversion" Then
            c.Kind = "ts"
        ElseIf Regex.IsMatch(d, "date|time") Then
            c.Kind = "date"
        ElseIf d = "" AndAlso vals.Count > 0 Then
            Dim f = vals(0)
            Select Case True
                Case TypeOf f Is Long OrElse TypeOf f Is Integer
                    c.Kind = If(vals.All(Function(x) Math.Abs(Convert.ToInt64(x)) < Integer.MaxValue), "int", "bigint")
                Case TypeOf f Is Double : c.Kind = "float"
                Case TypeOf f Is Boolean : c.Kind = "bit"
                Case TypeOf f Is DateTime : c.Kind = "date"
                Case TypeOf f Is Decimal
                    c.Kind = "dec" : c.P = 38 : c.S = (Decimal.GetBits(f)(3) >> 16) And 255
                Case TypeOf f Is String AndAlso vals.All(Function(x) DateRx.IsMatch(x.ToString()))
                    c.Kind = "date"
            End Select
        End If
        Return c
    End Function

    Sub WriteValue(c As Col, v As Object)
        If v Is Nothing OrElse IsDBNull(v) Then
            If c.Kind = "ts" Then
                WU(&HFFFF)
            ElseIf c.Kind = "str" Then
                w.Write(ULong.MaxValue)
            Else
                WB(0)
            End If
            Return
        End If
        Select Case c.Kind
            Case "int" : WB(4) : w.Write(Convert.ToInt32(v))
            Case "bigint" : WB(8) : w.Write(Convert.ToInt64(v))
            Case "float" : WB(8) : w.Write(Convert.ToDouble(v))
            Case "bit"
                If TypeOf v Is String Then v = Not Regex.IsMatch(v, "^(0|false|)$", Opt)
                WB(1) : WB(If(Convert.ToBoolean(v), 1, 0))
            Case "date"
                Dim t = If(TypeOf v Is DateTime, CDate(v), DateTime.Parse(v.ToString(), CultureInfo.InvariantCulture))
                Dim ticks = Math.Min(25919999L, CLng(Math.Round(t.TimeOfDay.Ticks * 300.0 / 10000000)))
                WB(8) : w.Write((t.Date - New DateTime(1900, 1, 1)).Days) : w.Write(CInt(ticks))
            Case "dec"
                Dim d = Convert.ToDecimal(v, CultureInfo.InvariantCulture)
                Dim bits = Decimal.GetBits(Decimal.Truncate(Decimal.Round(Math.Abs(d), c.S) * CDec(10 ^ c.S)))
                Dim len = DecLen(c.P)
                WB(len) : WB(If(d < 0, 0, 1))
                For i = 0 To (len - 1) \ 4 - 1 : w.Write(If(i < 3, bits(i), 0)) : Next
            Case "ts"
                Dim b = CType(v, Byte())
                ReDim Preserve b(7)
                WU(8) : w.Write(b)
            Case Else
                Dim b = Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))
                w.Write(CULng(b.Length))
                If b.Length > 0 Then w.Write(b.Length) : w.Write(b)
                w.Write(0)
        End Select
    End Sub

    ' SQLite's "no such table" becomes error 208 as SQL Server reports it; anything else 50000.
    Sub SqlError(ex As Exception, sql As String)
        Dim msg = Regex.Replace(ex.Message, "^SQLite error\s*", "").Replace(vbCr, " ").Replace(vbLf, " ").Trim()
        Dim num = 50000
        Dim m = Regex.Match(msg, "no such table: (?:main\.)?(\S+)")
        If m.Success Then
            Dim t = m.Groups(1).Value
            If Regex.IsMatch(sql, "\bdbo\.\[?" & Regex.Escape(t) & "\b", Opt) Then t = "dbo." & t
            num = 208 : msg = "Invalid object name '" & t & "'."
        End If
        Err(num, msg)
    End Sub
End Class
