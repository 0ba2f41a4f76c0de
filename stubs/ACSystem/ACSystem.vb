' Stand-in for the capture system's SQL Server database (ACSystem), where no SQL Server can be had.
' It speaks the part of TDS 7.4 that Mono's SqlClient uses and runs each SQL batch on an in-memory
' SQLite database, seeded at start from a SQL file in which environment variables are expanded.
' Usage: mono ACSystem.exe PORT SEEDFILE
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

Module ACSystem
    Private Db As SqliteConnection

    Sub Main(ByVal args() As String)
        Db = New SqliteConnection("Data Source=:memory:")
        Db.Open()
        Using seed As New SqliteCommand(Environment.ExpandEnvironmentVariables(File.ReadAllText(args(1))), Db)
            seed.ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("ACSystem stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    ''' <summary>
    ''' Answers each message of one connection until the client hangs up.
    ''' </summary>
    Private Sub Serve(ByVal client As TcpClient)
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                Dim type As Byte
                Dim message As Byte() = ReadMessage(stream, type)
                While message IsNot Nothing
                    ' Any other message type, such as an RPC request or an attention, gets no
                    ' reply here, whereas SQL Server runs RPC requests and acknowledges
                    ' attentions.
                    Select Case type
                        Case &H12 : Send(stream, Prelogin())
                        ' The login message is never read, so any user name and password are
                        ' accepted; SQL Server checks the credentials and answers a failed login
                        ' with an error.
                        Case &H10 : Send(stream, Login())
                        Case &H1 : Send(stream, RunBatch(message))
                    End Select
                    message = ReadMessage(stream, type)
                End While
            End Using
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>
    ''' Joins the packets of one message; Nothing when the connection is closed.
    ''' </summary>
    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadAll(stream, header) Then Return Nothing
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadAll(stream, data) Then Return Nothing
            body.Write(data, 0, data.Length)
        Loop Until (header(1) And &H1) = &H1
        Return body.ToArray()
    End Function

    Private Function ReadAll(ByVal stream As Stream, ByVal buffer As Byte()) As Boolean
        Dim done As Integer = 0
        While done < buffer.Length
            Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends a reply in packets no larger than the 4096 bytes agreed at login.
    ''' </summary>
    Private Sub Send(ByVal stream As Stream, ByVal data As Byte())
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            Dim header As Byte() = {&H4, If(last, CByte(1), CByte(0)), CByte((size + 8) \ 256), CByte((size + 8) Mod 256), 0, 0, packetId, 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            packetId = CByte((packetId + 1) Mod 256)
        Loop Until offset = data.Length
        stream.Flush()
    End Sub

    Private Function Prelogin() As Byte()
        ' Five option headers (token, offset and length big-endian), the terminator, then the data:
        ' version, encryption not supported, instance, thread id (empty) and MARS off.
        Return {&H0, 0, 26, 0, 6, &H1, 0, 32, 0, 1, &H2, 0, 33, 0, 1, &H3, 0, 34, 0, 0, &H4, 0, 34, 0, 1, &HFF,
                &HF, 0, 7, &HD0, 0, 0, &H2, &H0, &H0}
    End Function

    Private Function Login() As Byte()
        Dim reply As New BinaryWriter(New MemoryStream, Encoding.Unicode)
        WriteToken(reply, &HE3, Sub(w)
                                     w.Write(CByte(1))
                                     WriteBVarChar(w, "ACSystem")
                                     WriteBVarChar(w, "master")
                                 End Sub)
        WriteToken(reply, &HE3, Sub(w)
                                     w.Write(CByte(4))
                                     ' The packet size is always reported as 4096, whatever the
                                     ' client asked for; SQL Server grants the requested size
                                     ' within its limits.
                                     WriteBVarChar(w, "4096")
                                     WriteBVarChar(w, "4096")
                                 End Sub)
        WriteToken(reply, &HE3, Sub(w) w.Write(New Byte() {7, 5, &H9, &H4, &HD0, &H0, &H34, 0}))
        WriteToken(reply, &HAD, Sub(w)
                                     w.Write(New Byte() {1, &H74, 0, 0, &H4})
                                     WriteBVarChar(w, "ACSystem stand-in")
                                     w.Write(New Byte() {1, 0, 0, 0})
                                 End Sub)
        WriteDone(reply, 0, 0, 0)
        Return CType(reply.BaseStream, MemoryStream).ToArray()
    End Function

    ''' <summary>
    ''' Runs the query text on SQLite and answers with its columns and rows, or with SQLite's error.
    ''' </summary>
    Private Function RunBatch(ByVal message As Byte()) As Byte()
        Dim headersLength As Integer = BitConverter.ToInt32(message, 0)
        Dim sql As String = Encoding.Unicode.GetString(message, headersLength, message.Length - headersLength)
        Dim reply As New BinaryWriter(New MemoryStream, Encoding.Unicode)
        SyncLock Db
            Try
                ' The text runs in SQLite's dialect, not T-SQL, and only the first result set is
                ' sent, where SQL Server returns one for each statement of the batch.
                Using cmd As New SqliteCommand(sql, Db), r As SqliteDataReader = cmd.ExecuteReader()
                    Dim rows As Long = 0
                    If r.FieldCount > 0 Then
                        reply.Write(CByte(&H81))
                        reply.Write(CShort(r.FieldCount))
                        For i As Integer = 0 To r.FieldCount - 1
                            reply.Write(0)
                            reply.Write(CShort(1))
                            ' Only four column types are sent, so a column declared REAL or BLOB
                            ' arrives as nvarchar text; SQL Server sends each column's own type.
                            Select Case ColumnKind(r, i)
                                Case "INT" : reply.Write(New Byte() {&H26, 4})
                                Case "BIGINT" : reply.Write(New Byte() {&H26, 8})
                                Case "DATETIME" : reply.Write(New Byte() {&H6F, 8})
                                Case Else : reply.Write(New Byte() {&HE7, &H40, &H1F, &H9, &H4, &HD0, &H0, &H34})
                            End Select
                            WriteBVarChar(reply, r.GetName(i))
                        Next
                        While r.Read()
                            reply.Write(CByte(&HD1))
                            For i As Integer = 0 To r.FieldCount - 1
                                WriteValue(reply, ColumnKind(r, i), r.GetValue(i))
                            Next
                            rows += 1
                        End While
                    Else
                        rows = Math.Max(r.RecordsAffected, 0)
                    End If
                    WriteDone(reply, &H10, &HC1, rows)
                End Using
            Catch ex As Exception
                WriteToken(reply, &HAA, Sub(w)
                                             ' Every failure goes out with the same fixed error
                                             ' number, state and severity, unlike SQL Server,
                                             ' which reports those of the actual error.
                                             w.Write(1)
                                             w.Write(New Byte() {1, 16})
                                             w.Write(CShort(ex.Message.Length))
                                             w.Write(ex.Message.ToCharArray())
                                             WriteBVarChar(w, "ACSystem")
                                             WriteBVarChar(w, "")
                                             w.Write(1)
                                         End Sub)
                WriteDone(reply, &H2, &HC1, 0)
            End Try
        End SyncLock
        Return CType(reply.BaseStream, MemoryStream).ToArray()
    End Function

    ''' <summary>
    ''' The TDS type of a column follows the type SQLite declares for it.
    ''' </summary>
    Private Function ColumnKind(ByVal r As SqliteDataReader, ByVal i As Integer) As String
        Dim declared As String = r.GetDataTypeName(i).ToUpperInvariant()
        If declared.Contains("BIGINT") Then Return "BIGINT"
        If declared.Contains("INT") Then Return "INT"
        If declared.Contains("DATE") OrElse declared.Contains("TIME") Then Return "DATETIME"
        Return "NVARCHAR"
    End Function

    Private Sub WriteValue(ByVal w As BinaryWriter, ByVal kind As String, ByVal value As Object)
        If value Is DBNull.Value Then
            If kind = "NVARCHAR" Then w.Write(&HFFFFS) Else w.Write(CByte(0))
            Return
        End If
        Select Case kind
            Case "INT"
                w.Write(CByte(4))
                w.Write(Convert.ToInt32(value))
            Case "BIGINT"
                w.Write(CByte(8))
                w.Write(Convert.ToInt64(value))
            Case "DATETIME"
                Dim d As DateTime = Convert.ToDateTime(value)
                w.Write(CByte(8))
                w.Write(CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays))
                w.Write(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                Dim text As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                w.Write(CShort(text.Length))
                w.Write(text)
        End Select
    End Sub

    Private Sub WriteToken(ByVal w As BinaryWriter, ByVal token As Byte, ByVal body As Action(Of BinaryWriter))
        Dim part As New BinaryWriter(New MemoryStream, Encoding.Unicode)
        body(part)
        Dim data As Byte() = CType(part.BaseStream, MemoryStream).ToArray()
        w.Write(token)
        w.Write(CShort(data.Length))
        w.Write(data)
    End Sub

    Private Sub WriteBVarChar(ByVal w As BinaryWriter, ByVal text As String)
        w.Write(CByte(text.Length))
        w.Write(text.ToCharArray())
    End Sub

    Private Sub WriteDone(ByVal w As BinaryWriter, ByVal status As Short, ByVal command As Short, ByVal rows As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(command)
        w.Write(rows)
    End Sub
End Module
