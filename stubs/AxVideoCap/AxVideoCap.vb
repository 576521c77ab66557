' Stand-in for the ActiveX video capture control that Form1 hosts, which can't be had here (no COM).
' A plain PictureBox that reads an HTTP camera (MJPEG stream or still JPEG URL), shows its frames,
' saves snapshots and records AVI or MP4 through Debian's ffmpeg. Only the members Form1 calls.
Namespace AxVIDEOCAPLib

    Public Class AxVideoCap
        Inherits PictureBox

        ' The AVI compressors offered: the name shown, and the ffmpeg encoder behind it.
        Private Shared ReadOnly Compressors As String(,) = {{"MJPEG Compressor", "mjpeg"}, {"MPEG-4 Compressor", "mpeg4"}, {"Huffyuv Compressor", "huffyuv"}}

        Public Event IPCamEndOfStream As EventHandler

        ' The stand-in keeps no OCX state.
        Public Property OcxState As AxHost.State
        Public Property IPCamSetBufferSize As Integer
        Public Property CaptureMode As Boolean
        Public Property CaptureFileName As String = ""
        Public Property UseVideoCompressor As Boolean
        Public Property VideoCompressor As Short
        Public Property UseMp4EncoderPlugin As Boolean
        Public Property Mp4Width As Integer
        Public Property Mp4Height As Integer
        Public Property Mp4Videobitrate As Integer
        ' Kept as set: a JPEG or MJPEG camera carries no sound.
        Public Property PreviewCaptureAudio As Boolean
        Public ReadOnly Property IPCamWidth As Integer
        Public ReadOnly Property IPCamHeight As Integer
        Public ReadOnly Property IPCamFrameRate As Integer

        Private m_User As String
        Private m_Password As String
        Private m_Response As WebResponse
        Private m_Reader As Thread
        Private m_Capture As Process
        ' Raised by every stop, so that a reader thread of an earlier start ends quietly.
        Private m_Generation As Integer
        Private m_ShowPending As Boolean
        Private m_FullScreen As PictureBox

        Public Sub New()
            ' The picture is scaled to the control, as Mono draws no picture larger than its box.
            SizeMode = PictureBoxSizeMode.Zoom
        End Sub

        Public Function GetVideoCompressorCount() As Integer
            Return Compressors.GetLength(0)
        End Function

        Public Function GetVideoCompressorName(ByVal index As Short) As String
            Return Compressors(index, 0)
        End Function

        Public Function StartIPCamera(ByVal url As String, ByVal user As String, ByVal password As String) As Integer
            StopIPCamera()
            _IPCamWidth = 0
            _IPCamHeight = 0
            _IPCamFrameRate = 0
            If url = "" Then Return -8
            If CaptureMode AndAlso CaptureFileName = "" Then Return -6
            If CaptureMode AndAlso UseVideoCompressor AndAlso Not UseMp4EncoderPlugin AndAlso (VideoCompressor < 0 OrElse VideoCompressor >= GetVideoCompressorCount()) Then Return -7
            Dim address As Uri = Nothing
            If Not Uri.TryCreate(url, UriKind.Absolute, address) OrElse address.Scheme <> Uri.UriSchemeHttp Then Return -3
            m_User = user
            m_Password = password
            Dim nextFrame As Func(Of Byte())
            Try
                Dim answer As WebResponse = Fetch(url)
                If answer.ContentType.StartsWith("multipart/x-mixed-replace") Then
                    Dim stream As Stream = OpenStream(answer)
                    Dim boundary As String = "--" & answer.ContentType.Substring(answer.ContentType.IndexOf("boundary=") + 9).Trim(""""c)
                    ReadUntil(stream, boundary)
                    nextFrame = Function()
                                    Try
                                        If ReadUntil(stream, vbCrLf & vbCrLf) Is Nothing Then Return Nothing
                                        Return ReadUntil(stream, vbCrLf & boundary)
                                    Catch ex As Exception
                                        Return Nothing
                                    End Try
                                End Function
                ElseIf answer.ContentType.StartsWith("image/jpeg") Then
                    ' The first answer is the first picture; each further one is fetched anew.
                    nextFrame = Function()
                                    Try
                                        Using picture As WebResponse = If(answer, Fetch(url))
                                            answer = Nothing
                                            Return ReadUntil(OpenStream(picture), Nothing)
                                        End Using
                                    Catch ex As Exception
                                        Return Nothing
                                    End Try
                                End Function
                Else
                    answer.Close()
                    Return -3
                End If
            Catch ex As WebException
                Dim answer As HttpWebResponse = TryCast(ex.Response, HttpWebResponse)
                If answer Is Nothing Then Return -5
                answer.Close()
                Return If(answer.StatusCode = HttpStatusCode.Unauthorized, -4, -3)
            End Try

            ' The first frames give the size and, from their arrival times, the frame rate.
            Dim frames As New List(Of Byte())
            Dim clock As Stopwatch = Nothing
            Do
                Dim frame As Byte() = nextFrame()
                If frame Is Nothing Then Exit Do
                If clock Is Nothing Then clock = Stopwatch.StartNew()
                frames.Add(frame)
            Loop While frames.Count < 3
            Try
                If frames.Count = 0 Then Throw New ArgumentException("no frame")
                Using picture As New Bitmap(New MemoryStream(frames(0)))
                    _IPCamWidth = picture.Width
                    _IPCamHeight = picture.Height
                End Using
            Catch ex As ArgumentException
                StopIPCamera()
                Return -3
            End Try
            If frames.Count > 1 Then _IPCamFrameRate = CInt((frames.Count - 1) / clock.Elapsed.TotalSeconds)

            If CaptureMode Then
                Dim encoder As String = "-f avi -c:v rawvideo -pix_fmt bgr24"
                If UseMp4EncoderPlugin Then
                    encoder = String.Format("-f mp4 -c:v libx264 -pix_fmt yuv420p -b:v {0} -vf scale={1}:{2}", Mp4Videobitrate, Mp4Width, Mp4Height)
                ElseIf UseVideoCompressor Then
                    encoder = "-f avi -c:v " & Compressors(VideoCompressor, 1)
                End If
                Dim start As New ProcessStartInfo("ffmpeg", String.Format("-y -loglevel error -f mjpeg -framerate {0} -i - {1} ""{2}""", Math.Max(1, IPCamFrameRate), encoder, CaptureFileName))
                start.UseShellExecute = False
                start.RedirectStandardInput = True
                Try
                    m_Capture = Process.Start(start)
                Catch ex As ComponentModel.Win32Exception
                    StopIPCamera()
                    Return -1
                End Try
            End If

            Dim generation As Integer = m_Generation
            m_ShowPending = False
            m_Reader = New Thread(Sub() ReadFrames(frames, nextFrame, generation))
            m_Reader.IsBackground = True
            m_Reader.Start()
            Return 1
        End Function

        Public Sub StopIPCamera()
            Interlocked.Increment(m_Generation)
            If m_Response IsNot Nothing Then m_Response.Close()
            If m_Reader IsNot Nothing Then m_Reader.Join()
            m_Reader = Nothing
            FinishCapture()
        End Sub

        Public Sub SnapShotJPEG(ByVal fileName As String, ByVal quality As Integer)
            If Image Is Nothing Then Return
            Dim settings As New EncoderParameters(1)
            settings.Param(0) = New EncoderParameter(Imaging.Encoder.Quality, CLng(quality))
            Image.Save(fileName, Array.Find(ImageCodecInfo.GetImageEncoders(), Function(codec) codec.FormatID = ImageFormat.Jpeg.Guid), settings)
        End Sub

        Public Sub ShowFullScreen(ByVal show As Boolean)
            If m_FullScreen IsNot Nothing Then m_FullScreen.FindForm().Close()
            If Not show Then Return
            Dim window As New Form With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual, .Bounds = Screen.FromControl(Me).Bounds, .KeyPreview = True}
            m_FullScreen = New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.Black, .Image = Image}
            window.Controls.Add(m_FullScreen)
            AddHandler window.KeyDown, Sub(sender, e) If e.KeyCode = Keys.Escape Then window.Close()
            AddHandler window.FormClosed, Sub(sender, e) m_FullScreen = Nothing
            window.Show()
        End Sub

        ' The capture file is finished and the reader stopped when the form closes.
        Protected Overrides Sub OnHandleDestroyed(ByVal e As EventArgs)
            StopIPCamera()
            MyBase.OnHandleDestroyed(e)
        End Sub

        Private Sub ReadFrames(ByVal frames As List(Of Byte()), ByVal nextFrame As Func(Of Byte()), ByVal generation As Integer)
            For Each frame As Byte() In frames
                TakeFrame(frame)
            Next
            Dim current As Byte() = nextFrame()
            While current IsNot Nothing AndAlso generation = m_Generation
                TakeFrame(current)
                current = nextFrame()
            End While
            If generation <> m_Generation Then Return
            FinishCapture()
            BeginInvoke(New MethodInvoker(Sub() If generation = m_Generation Then RaiseEvent IPCamEndOfStream(Me, EventArgs.Empty)))
        End Sub

        ' Records the frame and shows it, skipping the showing while the form has not shown the last one.
        Private Sub TakeFrame(ByVal frame As Byte())
            If m_Capture IsNot Nothing Then
                Try
                    m_Capture.StandardInput.BaseStream.Write(frame, 0, frame.Length)
                Catch ex As IOException
                End Try
            End If
            If m_ShowPending OrElse Not IsHandleCreated Then Return
            Dim picture As Bitmap
            Try
                picture = New Bitmap(New MemoryStream(frame))
            Catch ex As ArgumentException
                Return
            End Try
            m_ShowPending = True
            BeginInvoke(New MethodInvoker(Sub()
                                              Dim shown As Image = Image
                                              Image = picture
                                              If m_FullScreen IsNot Nothing Then m_FullScreen.Image = picture
                                              If shown IsNot Nothing Then shown.Dispose()
                                              m_ShowPending = False
                                          End Sub))
        End Sub

        Private Sub FinishCapture()
            If m_Capture Is Nothing Then Return
            m_Capture.StandardInput.Close()
            m_Capture.WaitForExit()
            m_Capture = Nothing
        End Sub

        Private Function Fetch(ByVal url As String) As WebResponse
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Timeout = 5000
            request.ReadWriteTimeout = 10000
            If m_User <> "" Then request.Headers(HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(m_User & ":" & m_Password))
            m_Response = request.GetResponse()
            Return m_Response
        End Function

        ' IPCamSetBufferSize is the read buffer in bytes; 0 selects 64 KB.
        Private Function OpenStream(ByVal answer As WebResponse) As Stream
            Return New BufferedStream(answer.GetResponseStream(), If(IPCamSetBufferSize > 0, IPCamSetBufferSize, 65536))
        End Function

        ' The bytes up to the delimiter, which is read past; with no delimiter, all to the end.
        ' Nothing when the stream ends first.
        Private Shared Function ReadUntil(ByVal stream As Stream, ByVal delimiter As String) As Byte()
            Dim mark As Byte() = Encoding.ASCII.GetBytes(If(delimiter, ""))
            Dim data As New MemoryStream
            Do
                Dim value As Integer = stream.ReadByte()
                If value < 0 Then Return If(mark.Length = 0, data.ToArray(), Nothing)
                data.WriteByte(CByte(value))
                If mark.Length > 0 AndAlso value = mark(mark.Length - 1) AndAlso data.Length >= mark.Length Then
                    Dim start As Integer = CInt(data.Length) - mark.Length
                    Dim i As Integer = 0
                    While i < mark.Length AndAlso data.GetBuffer()(start + i) = mark(i)
                        i += 1
                    End While
                    If i = mark.Length Then
                        data.SetLength(start)
                        Return data.ToArray()
                    End If
                End If
            Loop
        End Function
    End Class

End Namespace
