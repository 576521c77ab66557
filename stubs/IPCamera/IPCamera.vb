' Stand-in for an IP camera, so that the viewer has a camera on this machine.
' IPCamera.exe PORT [FRAMES] [USER PASSWORD]: listens on 127.0.0.1:PORT. A path ending in .jpg answers
' one JPEG picture, any other path an MJPEG stream at about 10 frames per second, which ends after
' FRAMES frames when FRAMES is above 0. Pictures are 640x480, or WxH from a resolution=WxH query.
' Given USER and PASSWORD, a request without those Basic credentials gets 401.
Module IPCamera
    Private m_Frames As Integer
    Private m_Authorization As String = ""

    Sub Main(ByVal args As String())
        Dim port As Integer = Integer.Parse(args(0))
        If args.Length > 1 Then m_Frames = Integer.Parse(args(1))
        If args.Length > 3 Then m_Authorization = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(args(2) & ":" & args(3)))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("IP camera listening on http://127.0.0.1:{0}/", port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim server As New Thread(Sub() Serve(client))
            server.IsBackground = True
            server.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim target As String = reader.ReadLine().Split(" "c)(1)
            Dim authorization As String = ""
            Dim line As String = reader.ReadLine()
            While line <> ""
                If line.StartsWith("Authorization:", StringComparison.OrdinalIgnoreCase) Then authorization = line.Substring(14).Trim()
                line = reader.ReadLine()
            End While
            Dim size As Match = Regex.Match(target, "resolution=(\d+)x(\d+)")
            Dim width As Integer = If(size.Success, Integer.Parse(size.Groups(1).Value), 640)
            Dim height As Integer = If(size.Success, Integer.Parse(size.Groups(2).Value), 480)
            Try
                If m_Authorization <> "" AndAlso authorization <> m_Authorization Then
                    Send(stream, "HTTP/1.1 401 Unauthorized" & vbCrLf & "WWW-Authenticate: Basic realm=""camera""" & vbCrLf & "Content-Length: 0" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                ElseIf target.Split("?"c)(0).EndsWith(".jpg") Then
                    Dim picture As Byte() = Draw(width, height, 1)
                    Send(stream, "HTTP/1.1 200 OK" & vbCrLf & "Content-Type: image/jpeg" & vbCrLf & "Content-Length: " & picture.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    stream.Write(picture, 0, picture.Length)
                Else
                    Send(stream, "HTTP/1.1 200 OK" & vbCrLf & "Content-Type: multipart/x-mixed-replace; boundary=frame" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    Dim count As Integer = 0
                    While m_Frames <= 0 OrElse count < m_Frames
                        count += 1
                        Dim picture As Byte() = Draw(width, height, count)
                        Send(stream, "--frame" & vbCrLf & "Content-Type: image/jpeg" & vbCrLf & "Content-Length: " & picture.Length & vbCrLf & vbCrLf)
                        stream.Write(picture, 0, picture.Length)
                        Send(stream, vbCrLf)
                        Thread.Sleep(100)
                    End While
                    Send(stream, "--frame--" & vbCrLf)
                End If
            Catch ex As IOException
                ' The viewer went away.
            End Try
        End Using
    End Sub

    Private Sub Send(ByVal stream As Stream, ByVal text As String)
        Dim data As Byte() = Encoding.ASCII.GetBytes(text)
        stream.Write(data, 0, data.Length)
    End Sub

    ' A JPEG picture that shows the frame number and the time.
    Private Function Draw(ByVal width As Integer, ByVal height As Integer, ByVal number As Integer) As Byte()
        Using picture As New Bitmap(width, height), canvas As Graphics = Graphics.FromImage(picture), font As New Font(FontFamily.GenericSansSerif, 20), output As New MemoryStream
            canvas.Clear(Color.FromArgb(40, 60, 90))
            canvas.FillEllipse(Brushes.Orange, (number * 10) Mod width, height \ 2, 40, 40)
            canvas.DrawString("Frame " & number & vbCrLf & DateTime.Now.ToString("HH:mm:ss.fff"), font, Brushes.White, 10, 10)
            picture.Save(output, ImageFormat.Jpeg)
            Return output.ToArray()
        End Using
    End Function
End Module
