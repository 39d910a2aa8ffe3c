' Stand-in for the conference service: answers /xmlapi/hscfunction.jsp?username=...&password=... on
' 127.0.0.1, as a web proxy does, from an account file. The right user name and password get STATUS
' OK with the account's PARAMETERS; anything else gets an ERROR with a description.
' Usage: ConferenceService.exe PORT ACCOUNTS.xml
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Service

    Sub Main(ByVal args() As String)
        Dim accounts As XElement = XElement.Load(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("Conference service stand-in on 127.0.0.1:" & args(0))
        Do
            Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim requestLine As String = reader.ReadLine()
                If requestLine Is Nothing Then Continue Do
                Do While Not String.IsNullOrEmpty(reader.ReadLine())
                Loop
                Dim target As New Uri(New Uri("http://localhost/"), requestLine.Split(" "c)(1))
                Dim status As String = "200 OK"
                Dim body As String
                If target.AbsolutePath = "/xmlapi/hscfunction.jsp" Then
                    body = Answer(accounts, Query(target)).ToString()
                Else
                    status = "404 Not Found"
                    body = "<RESPONSE><ERROR><description>Not found</description></ERROR></RESPONSE>"
                End If
                Console.WriteLine(requestLine & " -> " & body)
                Dim content As Byte() = Encoding.UTF8.GetBytes(body)
                Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: text/xml; charset=utf-8" & vbCrLf &
                    "Content-Length: " & content.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(content, 0, content.Length)
            End Using
        Loop
    End Sub

    Private Function Query(ByVal target As Uri) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        For Each pair As String In target.Query.TrimStart("?"c).Split("&"c)
            Dim parts As String() = pair.Split({"="c}, 2)
            If parts.Length = 2 Then values(Uri.UnescapeDataString(parts(0))) = Uri.UnescapeDataString(parts(1).Replace("+", " "))
        Next
        Return values
    End Function

    ''' <summary>
    ''' The account's STATUS and PARAMETERS for the right user name and password, else an ERROR.
    ''' </summary>
    Private Function Answer(ByVal accounts As XElement, ByVal query As Dictionary(Of String, String)) As XElement
        Dim userName As String = Nothing, password As String = Nothing
        query.TryGetValue("username", userName)
        query.TryGetValue("password", password)
        Dim account As XElement = accounts.Elements("account").FirstOrDefault(Function(a) a.@username = userName AndAlso a.@password = password)
        If account Is Nothing Then
            Return <RESPONSE><ERROR><description>Invalid user name or password.</description></ERROR></RESPONSE>
        End If
        Return <RESPONSE>
                   <STATUS><result>OK</result></STATUS>
                   <PARAMETERS>
                       <passcode><%= account.@passcode %></passcode>
                       <hostid><%= account.@hostid %></hostid>
                       <skype_prefix><%= account.@skype_prefix %></skype_prefix>
                       <%= account.Elements("includenumber") %>
                       <%= account.Elements("excludenumber") %>
                   </PARAMETERS>
               </RESPONSE>
    End Function

End Module
