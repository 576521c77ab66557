' Drives Form1 as a user would, against the IP camera stand-in on loopback ports.
Public Class Form1Tests
    Implements IClassFixture(Of Cameras), IDisposable

    ''' <summary>
    ''' xUnit creates one Cameras for the whole class and passes it to each test's constructor, so
    ''' the camera processes start once and are killed after the last test.
    ''' </summary>
    Private ReadOnly m_Cameras As Cameras
    ''' <summary>
    ''' xUnit builds a new instance of this class for every test, so each test starts from a fresh
    ''' form in its default state.
    ''' </summary>
    Private ReadOnly m_Form As New Form1()
    ' What the message boxes said, in order.
    Private ReadOnly m_Messages As New List(Of String)
    ' The files a test saves, in a folder of its own: the save dialog lists the last file's folder, and
    ' Mono's dialog can deadlock when closed while it still makes thumbnails of many pictures there.
    Private ReadOnly m_Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName

    Public Sub New(ByVal cameras As Cameras)
        m_Cameras = cameras
        ' Showing the form creates the window handles; the capture control shows no frame while
        ' its handle is not created.
        m_Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the form destroys the control's handle, which stops the camera reader and
        ' finishes any recording before the folder and its files are deleted.
        m_Form.Dispose()
        Directory.Delete(m_Folder, True)
    End Sub

    <Fact>
    Public Sub Window_lists_the_URLs_and_compressors()
        Assert.Equal("IP Camera", m_Form.Text)
        ' Index 3, "Custom", is the entry that lets a test type its own URL into Text1.
        Assert.Equal(4, m_Form.cboIPCamURL.Items.Count)
        Assert.Equal(0, m_Form.cboIPCamURL.SelectedIndex)
        Assert.Equal("Custom", m_Form.cboIPCamURL.Items(3))
        ' Three entries, one for each compressor name the control offers.
        Assert.Equal(3, m_Form.cboVideoCompressor.Items.Count)
        Assert.Equal("MJPEG Compressor", m_Form.cboVideoCompressor.Text)
    End Sub

    <Fact>
    Public Sub Custom_entry_and_custom_buffer_enable_their_boxes()
        m_Form.cboIPCamURL.SelectedIndex = 3
        Assert.True(m_Form.Text1.Enabled)
        m_Form.cboIPCamURL.SelectedIndex = 1
        Assert.False(m_Form.Text1.Enabled)
        Assert.False(m_Form.txtcustombuffer.Enabled)
        ' Only with the default buffer unchecked can a buffer size be typed.
        m_Form.chkusedefaultbuffer.Checked = False
        Assert.True(m_Form.txtcustombuffer.Enabled)
    End Sub

    <Theory>
    <InlineData("/mjpg/video.mjpg?resolution=320x240", False)>
    <InlineData("/cgi-bin/viewer/video.jpg?resolution=320x240", True)>
    Public Sub Start_shows_the_picture_its_size_and_frame_rate(ByVal path As String, ByVal customBuffer As Boolean)
        ' The .jpg path has the camera answer single pictures, fetched anew for each frame; with
        ' it the custom buffer box is used as well.
        m_Form.chkusedefaultbuffer.Checked = Not customBuffer
        Start(m_Form.Command1, path)
        Assert.Empty(m_Messages)
        ' The camera honours resolution=320x240 in the query, so these labels show the first
        ' frame's size and not the 640x480 default.
        Assert.Equal("320", Label("lblwidth"))
        Assert.Equal("240", Label("lblheight"))
        ' The rate is measured from the arrival times of the first frames, so only its being above
        ' 0 is checked.
        Assert.True(CInt(Label("lblframerate")) > 0)
        ' Frames reach the control through BeginInvoke from the reader thread, so the picture
        ' appears only after some waiting.
        WaitUntil(Function() m_Form.AxVideoCap1.Image IsNot Nothing)
    End Sub

    <Fact>
    Public Sub Stop_ends_the_picture_without_end_of_stream()
        Start(m_Form.Command1, "/mjpg/video.mjpg")
        WaitUntil(Function() m_Form.AxVideoCap1.Image IsNot Nothing)
        ' Stopping raises the control's generation, so the reader ends without raising the
        ' end-of-stream event that would add to ListBox1.
        m_Form.Command2.PerformClick()
        Dim shown As Drawing.Image = m_Form.AxVideoCap1.Image
        Pause(500)
        ' Half a second later the same Image object is shown: no frame arrived after the stop.
        Assert.Same(shown, m_Form.AxVideoCap1.Image)
        Assert.Empty(m_Form.ListBox1.Items)
    End Sub

    <Fact>
    Public Sub Snapshot_saves_the_picture_as_JPEG()
        Start(m_Form.Command1, "/mjpg/video.mjpg?resolution=320x240")
        WaitUntil(Function() m_Form.AxVideoCap1.Image IsNot Nothing)
        Dim file As String = TempFile(".jpg")
        ' Button1 opens the save dialog, which Click answers with the file name.
        Click(m_Form.Button1, file)
        Using picture As Drawing.Image = Drawing.Image.FromFile(file)
            Assert.Equal(Drawing.Imaging.ImageFormat.Jpeg.Guid, picture.RawFormat.Guid)
            ' The snapshot keeps the frame's 320x240 size, not the size the control draws it at.
            Assert.Equal(New Drawing.Size(320, 240), picture.Size)
        End Using
    End Sub

    <Fact>
    Public Sub Capture_to_AVI_records_with_the_chosen_compressor()
        Dim file As String = TempFile(".avi")
        ' Index 1 is "MPEG-4 Compressor", whose ffmpeg encoder mpeg4 is what ffprobe reports as
        ' the codec.
        m_Form.cboVideoCompressor.SelectedIndex = 1
        Start(m_Form.Button2, "/mjpg/video.mjpg", file)
        ' At about 10 frames per second a second of recording gives enough frames for the count
        ' check.
        Pause(1000)
        ' Stopping closes ffmpeg's input and waits for it to exit, so the file is complete before
        ' ffprobe reads it.
        m_Form.Command2.PerformClick()
        Dim found As String() = Probe(file)
        Assert.Equal("mpeg4", found(0))
        ' The AVI is not scaled, so it keeps the camera's default 640x480.
        Assert.Equal("640x480", found(1) & "x" & found(2))
        Assert.True(CInt(found(3)) > 3)
    End Sub

    ' Snapshot, AVI and MP4 share one save dialog: a cancel there saves and records nothing.
    <Theory>
    <InlineData("Button1")>
    <InlineData("Button2")>
    <InlineData("Button4")>
    Public Sub Cancelled_save_dialog_leaves_the_last_file_alone(ByVal button As String)
        Start(m_Form.Command1, "/mjpg/video.mjpg")
        WaitUntil(Function() m_Form.AxVideoCap1.Image IsNot Nothing)
        Dim file As String = TempFile(".jpg")
        ' A snapshot first makes a file whose bytes the cancelled dialog must leave as they are;
        ' the dialog then opens in this file's folder.
        Click(m_Form.Button1, file)
        Dim saved As Byte() = IO.File.ReadAllBytes(file)
        Pause(300)
        ' Nothing as the file name makes Answer press Cancel in the save dialog.
        Click(CType(m_Form.Controls(button), Button), Nothing)
        ' Time for a capture or snapshot to write to the file, had the cancel started one.
        Pause(1000)
        m_Form.Command2.PerformClick()
        Assert.Equal(saved, IO.File.ReadAllBytes(file))
        Assert.Empty(m_Messages)
    End Sub

    <Fact>
    Public Sub Capture_to_MP4_records_720x480()
        Dim file As String = TempFile(".mp4")
        Start(m_Form.Button4, "/mjpg/video.mjpg", file)
        Pause(1000)
        ' Closing the form, not Stop, ends the recording here: the destroyed handle stops the
        ' reader and lets ffmpeg finish the file.
        m_Form.Close()
        Dim found As String() = Probe(file)
        ' libx264 output shows as h264, and the frames are scaled from the camera's 640x480 to
        ' 720x480.
        Assert.Equal("h264,720,480", String.Join(",", found, 0, 3))
        Assert.True(CInt(found(3)) > 3)
    End Sub

    <Fact>
    Public Sub Full_screen_shows_the_picture_until_Esc()
        Start(m_Form.Command1, "/mjpg/video.mjpg")
        m_Form.Button3.PerformClick()
        ' The full-screen window is the only open form besides the main one.
        Dim window As Form = Application.OpenForms.Cast(Of Form).Single(Function(open) open IsNot m_Form)
        Assert.Equal(FormBorderStyle.None, window.FormBorderStyle)
        ' The window covers the bounds of the screen the control is on, which here is the primary
        ' screen.
        Assert.Equal(Screen.PrimaryScreen.Bounds, window.Bounds)
        WaitUntil(Function() CType(window.Controls(0), PictureBox).Image IsNot Nothing)
        ' Xvfb runs no window manager to give the window the keyboard: the key goes to it directly.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(window, {New KeyEventArgs(Keys.Escape)})
        ' Esc closes the window, and closing a form opened with Show disposes it.
        WaitUntil(Function() window.IsDisposed)
    End Sub

    <Fact>
    Public Sub End_of_stream_is_logged_and_reconnects()
        ' The limited camera ends its stream after 10 frames, about a second.
        Start(m_Form.Command1, "/mjpg/video.mjpg", port:=m_Cameras.Limited)
        WaitUntil(Function() m_Form.ListBox1.Items.Count = 1)
        Assert.Equal("End of stream", m_Form.ListBox1.Items(0))
        ' After the end of stream the size and frame rate labels show zeros.
        Assert.Equal("0 0 0", Label("lblwidth") & " " & Label("lblheight") & " " & Label("lblframerate"))
        ' A second entry shows the form started the camera again and that stream ended too; 10
        ' seconds leave room for the restart.
        WaitUntil(Function() m_Form.ListBox1.Items.Count = 2, 10)
    End Sub

    <Theory>
    <InlineData("", "secret", "The URL is empty")>
    <InlineData("http://127.0.0.1:{0}/mjpg/video.mjpg", "wrong", "Authentication failure")>
    <InlineData("http://127.0.0.1:{1}/mjpg/video.mjpg", "secret", "General network error")>
    <InlineData("rtsp://127.0.0.1:{0}/live/ch00_0", "secret", "Invalid Stream, not support this stream")>
    Public Sub Start_failures_show_their_message(ByVal url As String, ByVal password As String, ByVal message As String)
        m_Form.cboIPCamURL.SelectedIndex = 3
        ' {0} is the protected camera's port and {1} a port just found free, where nothing
        ' listens; the control gives -8 for the empty URL, -4 for the 401 answer to a wrong
        ' password, -5 for no answer and -3 for the rtsp scheme.
        m_Form.Text1.Text = String.Format(url, m_Cameras.Protected, Cameras.FreePort())
        m_Form.txtUserID.Text = "admin"
        m_Form.txtPass.Text = password
        Click(m_Form.Command1, Nothing)
        Assert.Equal({message}, m_Messages)
        ' No start succeeded, so the width label still reads 0.
        Assert.Equal("0", Label("lblwidth"))
    End Sub

    ' Chooses "Custom" with a loopback URL to a camera and clicks a start button.
    Private Sub Start(ByVal button As Button, ByVal path As String, Optional ByVal fileName As String = Nothing, Optional ByVal port As Integer = 0)
        m_Form.cboIPCamURL.SelectedIndex = 3
        ' Port 0 selects the protected camera, which needs the admin / secret credentials typed
        ' below.
        m_Form.Text1.Text = "http://127.0.0.1:" & If(port = 0, m_Cameras.Protected, port) & path
        m_Form.txtUserID.Text = "admin"
        m_Form.txtPass.Text = "secret"
        Click(button, fileName)
    End Sub

    ' Clicks the button, answering each modal window it opens as a user would: a message box with OK,
    ' the save dialog with fileName, or with Cancel when fileName is Nothing.
    Private Sub Click(ByVal button As Button, ByVal fileName As String)
        ' A Windows Forms timer still ticks while a modal window runs its own message loop, so
        ' Answer can close the windows that would otherwise keep PerformClick from returning.
        Using answering As New Timer With {.Interval = 200}
            AddHandler answering.Tick, Sub() Answer(fileName)
            answering.Start()
            button.PerformClick()
        End Using
    End Sub

    Private Sub Answer(ByVal fileName As String)
        ' ToArray takes a copy, as closing a window changes OpenForms during the loop.
        For Each window As Form In Application.OpenForms.Cast(Of Form).ToArray()
            ' The main form and non-modal windows, such as the full-screen one, are left alone.
            If window Is m_Form OrElse Not window.Visible OrElse Not window.Modal Then Continue For
            ' msgbox_text is a private field of Mono's message box form; finding it tells a
            ' message box apart from the save dialog.
            Dim text As Reflection.FieldInfo = window.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If text IsNot Nothing Then m_Messages.Add(CStr(text.GetValue(window)))
            Dim controls As IEnumerable(Of Control) = AllControls(window)
            ' In the save dialog the file name is typed into the editable drop-down combo box.
            If fileName IsNot Nothing Then controls.OfType(Of ComboBox).First(Function(box) box.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
            Dim choice As String = If(text IsNot Nothing, "OK", If(fileName Is Nothing, "Cancel", "Save"))
            ' Button texts may carry & for their access key, so it is removed before comparing.
            controls.OfType(Of Button).First(Function(answer) answer.Text.Replace("&", "") = choice).PerformClick()
        Next
    End Sub

    Private Shared Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        ' Lists every descendant control depth first, each control before its children.
        Return parent.Controls.Cast(Of Control).SelectMany(Function(child) {child}.Concat(AllControls(child)))
    End Function

    Private Function Label(ByVal name As String) As String
        ' Controls(name) searches only the form's direct children.
        Return m_Form.Controls(name).Text
    End Function

    Private Function TempFile(ByVal extension As String) As String
        Return Path.Combine(m_Folder, Guid.NewGuid().ToString() & extension)
    End Function

    ' The codec, width, height and frame count of a video file's picture, as ffprobe reads them.
    Private Shared Function Probe(ByVal file As String) As String()
        ' -count_frames decodes the whole stream so that nb_read_frames counts the frames actually
        ' read; csv=p=0 prints just "codec,width,height,frames".
        Dim start As New ProcessStartInfo("ffprobe", "-v error -count_frames -select_streams v:0 -show_entries stream=codec_name,width,height,nb_read_frames -of csv=p=0 """ & file & """")
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Using ffprobe As Process = Process.Start(start)
            Return ffprobe.StandardOutput.ReadToEnd().Trim().Split(","c)
        End Using
    End Function

    ''' <summary>
    ''' Polls every 20 ms while the form keeps handling messages; the last check fails the test on a
    ''' timeout.
    ''' </summary>
    Private Shared Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 5)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While Not condition() AndAlso clock.Elapsed.TotalSeconds < seconds
            Pause(20)
        End While
        Assert.True(condition())
    End Sub

    ' Waits while the form goes on handling its messages.
    Private Shared Sub Pause(ByVal milliseconds As Integer)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While clock.ElapsedMilliseconds < milliseconds
            ' DoEvents runs the BeginInvoke calls from the reader thread and the timer ticks on
            ' this thread.
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub
End Class

' The IP camera stand-in, started on free loopback ports for the tests and ended after them.
Public Class Cameras
    Implements IDisposable

    ' A camera that asks for admin / secret.
    Public ReadOnly [Protected] As Integer
    ' A camera whose streams end after 10 frames.
    Public ReadOnly Limited As Integer
    Private ReadOnly m_Running As New List(Of Process)

    Public Sub New()
        ' The protected camera streams without a frame limit (0) and asks for credentials; the
        ' limited one asks for none.
        [Protected] = Start("0 admin secret")
        Limited = Start("10")
    End Sub

    Private Function Start(ByVal arguments As String) As Integer
        Dim port As Integer = FreePort()
        Dim program As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IPCamera.exe")
        Dim camera As New ProcessStartInfo("mono", """" & program & """ " & port & " " & arguments)
        camera.UseShellExecute = False
        camera.RedirectStandardOutput = True
        m_Running.Add(Process.Start(camera))
        ' The camera prints its one line only after its listener has started, so reading it waits
        ' until the port accepts connections.
        m_Running.Last().StandardOutput.ReadLine()
        Return port
    End Function

    Public Shared Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        ' Port 0 lets the system pick an unused port; assigning to the function name sets the
        ' value returned.
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each camera As Process In m_Running
            ' The cameras accept clients in an endless loop, so they end only when killed.
            camera.Kill()
        Next
    End Sub
End Class
