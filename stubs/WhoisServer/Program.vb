' Stand-in for the public WHOIS servers (port 43) that the DNS look-up tool (004_My) queries. It
' answers each query from a data file instead of a registry's database:
'   mono bin/WhoisServer.exe [port [data file]]     (defaults: 43, whois-data.txt beside the exe)
' Data file: a line "[name]" starts the answer for the query "name" (a domain name or an IP
' address, any case); the lines up to the next "[" line are sent as they stand. An unknown name
' gets "No match for "name".". One query per connection, answered, then the connection closes.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Program

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 43)
        Dim dataFile As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "whois-data.txt"))
        Start(port, dataFile)
        Console.WriteLine("WHOIS stand-in listening on 127.0.0.1:" & port)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts answering on 127.0.0.1:port in the background.</summary>
    Friend Function Start(port As Integer, dataFile As String) As TcpListener
        Dim answers As Dictionary(Of String, String) = ReadData(dataFile)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim t As New Threading.Thread(Sub() Serve(listener, answers))
        t.IsBackground = True
        t.Start()
        Return listener
    End Function

    Private Function ReadData(dataFile As String) As Dictionary(Of String, String)
        Dim answers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim key As String = Nothing
        Dim sb As New StringBuilder
        For Each line In File.ReadAllLines(dataFile).Concat({"["})
            If line.StartsWith("[") Then
                If key IsNot Nothing Then answers(key) = sb.ToString()
                key = line.Trim("["c, "]"c, " "c)
                sb.Clear()
            ElseIf key IsNot Nothing Then
                sb.Append(line & vbCrLf)
            End If
        Next
        Return answers
    End Function

    Private Sub Serve(listener As TcpListener, answers As Dictionary(Of String, String))
        Do
            Dim client As TcpClient
            Try
                client = listener.AcceptTcpClient()
            Catch
                Exit Sub
            End Try
            Using client
                Dim stream = client.GetStream()
                Dim query As String = New StreamReader(stream, Encoding.ASCII).ReadLine()
                query = If(query, "").Trim()
                Dim answer As String = Nothing
                If Not answers.TryGetValue(query, answer) Then answer = "No match for """ & query & """." & vbCrLf
                Dim b = Encoding.UTF8.GetBytes(answer)
                stream.Write(b, 0, b.Length)
            End Using
        Loop
    End Sub

End Module
