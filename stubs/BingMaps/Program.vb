' Stand-in for the Bing Maps REST server. It has no map data: for GET /REST/v1/Locations/{lat},{lon}
' it answers, in the JSON of Bing's Locations call, one location whose point is the point asked
' about snapped to a grid of 0.001 degrees and whose name is made from that point.
' The program reaches it as its HTTP proxy (http_proxy), so the requests come in absolute form
' (GET http://dev.virtualearth.net/REST/v1/...), which is why it reads HTTP from a TcpListener.
' Usage: mono BingMaps.exe [port]   (listens on 127.0.0.1, port 8095 by default)
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Module Program
    Sub Main(args As String())
        Dim port = If(args.Length > 0, CInt(args(0)), 8095)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Bing Maps stand-in on 127.0.0.1:" & port)
        Do
            Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim requestLine = reader.ReadLine()
                Do While Not String.IsNullOrEmpty(reader.ReadLine())
                Loop
                Dim status = "200 OK"
                Dim body = Answer(requestLine)
                If body Is Nothing Then
                    status = "404 Not Found"
                    body = "{""statusCode"":404,""statusDescription"":""Not Found""}"
                End If
                Console.WriteLine(requestLine & " -> " & status)
                Dim bytes = Encoding.UTF8.GetBytes(body)
                Dim head = "HTTP/1.1 " & status & vbCrLf & "Content-Type: application/json; charset=utf-8" & vbCrLf &
                           "Content-Length: " & bytes.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
                stream.Write(Encoding.ASCII.GetBytes(head), 0, head.Length)
                stream.Write(bytes, 0, bytes.Length)
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' The JSON for a Locations request line, or Nothing for any other request.
    ''' </summary>
    Function Answer(requestLine As String) As String
        Dim match = Regex.Match(If(requestLine, ""), "^GET\s+(?:https?://[^/]+)?/REST/v1/Locations/(-?[\d.]+),(-?[\d.]+)", RegexOptions.IgnoreCase)
        If Not match.Success Then Return Nothing
        Dim latitude = Math.Round(Double.Parse(match.Groups(1).Value, CultureInfo.InvariantCulture), 3)
        Dim longitude = Math.Round(Double.Parse(match.Groups(2).Value, CultureInfo.InvariantCulture), 3)
        Dim name = String.Format(CultureInfo.InvariantCulture, "Grid point {0:0.000}, {1:0.000}", latitude, longitude)
        Return String.Format(CultureInfo.InvariantCulture,
            "{{""authenticationResultCode"":""ValidCredentials"",""resourceSets"":[{{""estimatedTotal"":1,""resources"":[" &
            "{{""__type"":""Location:http://schemas.microsoft.com/search/local/ws/rest/v1"",""name"":""{0}""," &
            """point"":{{""type"":""Point"",""coordinates"":[{1},{2}]}}}}]}}],""statusCode"":200,""statusDescription"":""OK""}}",
            name, latitude.ToString("R", CultureInfo.InvariantCulture), longitude.ToString("R", CultureInfo.InvariantCulture))
    End Function
End Module
