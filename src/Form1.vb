' Drives a camera-capture ActiveX control from a Windows Form that can preview a network camera,
' record it to AVI or MP4, save JPEG snapshots and reconnect when the stream ends. Preview, AVI
' and MP4 each stop any running session, set the control's mode and buffer, then start the camera
' with the URL from the combo box or the custom text box. The camera's start call returns 1 on
' success or a negative code, which becomes a message box. An end-of-stream event enables a timer,
' and the timer's tick makes up to four restart attempts.
Option Strict Off
Option Explicit On

Partial Friend Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared default instance of the form, handed out by DefInstance and set by the constructor.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As Form1
    ''' <summary>
    ''' True only while the DefInstance getter is constructing a form, so the constructor knows to
    ''' register that form as the default.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean

    ''' <summary>
    ''' Makes this form the default instance when there is none yet and it is either being built by
    ''' DefInstance or is the program's startup form; any exception from the entry-point check is
    ''' caught and ignored.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns the default form, creating a new one if none exists or the stored one has been
    ''' disposed; the setter replaces it without any check.
    ''' </summary>
    Public Shared Property DefInstance() As Form1
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New Form1()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal value As Form1)
            m_vb6FormDefInstance = value
        End Set
    End Property

    ''' <summary>
    ''' Starts live preview; capture mode is turned off so no file is written.
    ''' </summary>
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        AxVideoCap1.StopIPCamera()
        AxVideoCap1.CaptureMode = False
        AxVideoCap1.PreviewCaptureAudio = chkpreviewaudio.Checked
        Dim result As Integer
        ' A buffer size of 0 is sent when the default-buffer box is checked; otherwise the custom
        ' text is parsed, and non-numeric text makes Convert.ToInt32 throw a FormatException.
        If chkusedefaultbuffer.Checked Then
            AxVideoCap1.IPCamSetBufferSize = 0
        Else
            AxVideoCap1.IPCamSetBufferSize = System.Convert.ToInt32(txtcustombuffer.Text)
        End If
        ' Index 3 is the "Custom" entry added on load, so its URL comes from Text1 instead of the
        ' combo text.
        If cboIPCamURL.SelectedIndex = 3 Then
            result = AxVideoCap1.StartIPCamera(Text1.Text, txtUserID.Text, txtPass.Text)
        Else
            result = AxVideoCap1.StartIPCamera(cboIPCamURL.Text, txtUserID.Text, txtPass.Text)
        End If
        ' Only codes -1 through -8 produce a message; any other value that is not 1 fails
        ' silently.
        If result <> 1 Then
            If result = -8 Then MessageBox.Show("The URL is empty")
            If result = -7 Then MessageBox.Show("Video Compressor cannot use, please select another one")
            If result = -6 Then MessageBox.Show("Capture Filename empty")
            If result = -5 Then MessageBox.Show("General network error")
            If result = -4 Then MessageBox.Show("Authentication failure")
            If result = -3 Then MessageBox.Show("Invalid Stream, not support this stream")
            If result = -2 Then MessageBox.Show("Filter failure")
            If result = -1 Then MessageBox.Show("Create Graph failure")
        End If
        ' The labels are refreshed even after a failed start, so they show whatever values the
        ' control reports at that point.
        lblframerate.Text = AxVideoCap1.IPCamFrameRate.ToString
        lblwidth.Text = AxVideoCap1.IPCamWidth.ToString
        lblheight.Text = AxVideoCap1.IPCamHeight.ToString
    End Sub
    'UPGRADE_WARNING: Event Command2.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        AxVideoCap1.StopIPCamera()
    End Sub
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim VideoCompressorName As String
        Dim i As Integer
        Dim VideoCompressorHasDivX As Boolean
        VideoCompressorHasDivX = False
        ' Fills the compressor list and picks a default. The first name starting with "DivX" wins
        ' and locks the choice. "MJPEG Compressor" is chosen only while no DivX has been seen. For
        ' example, with MJPEG at 0 and DivX at 1, the selection moves from 0 to 1. If neither name
        ' appears, the selection stays at -1.
        For i = 0 To AxVideoCap1.GetVideoCompressorCount - 1
            VideoCompressorName = AxVideoCap1.GetVideoCompressorName(CShort(i))
            cboVideoCompressor.Items.Add(VideoCompressorName)
            'Set default for compress video file is DIVX
            If ((VideoCompressorName.StartsWith("DivX")) And Not VideoCompressorHasDivX) Then
                cboVideoCompressor.SelectedIndex = i
                VideoCompressorHasDivX = True
            End If
            ' Set default for compress video file is MJPEG
            If (Trim(VideoCompressorName) = "MJPEG Compressor" And Not VideoCompressorHasDivX) Then
                cboVideoCompressor.SelectedIndex = i
            End If
        Next
        ' The order of these four entries matters: the start handlers and the timer treat index 3
        ' as the custom URL.
        cboIPCamURL.Items.Add("http://203.0.113.10:80/cgi-bin/viewer/video.jpg")
        cboIPCamURL.Items.Add("http://203.0.113.11:80/mjpg/video.mjpg")
        cboIPCamURL.Items.Add("rtsp://203.0.113.12:554/live/ch00_0")
        cboIPCamURL.Items.Add("Custom")
        cboIPCamURL.SelectedIndex = 0
    End Sub
    Private Sub Check1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Saves the current frame as a JPEG; cancelling the dialog skips the snapshot.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        SaveFileDialog1.Filter = "JPEG File (*.jpg)|*.jpg"

        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        AxVideoCap1.SnapShotJPEG(SaveFileDialog1.FileName, 90)
    End Sub
    ''' <summary>
    ''' Records to AVI using the selected compressor; the session is stopped and the settings are
    ''' applied before the file dialog, so cancelling leaves the camera stopped.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        AxVideoCap1.StopIPCamera()
        AxVideoCap1.UseVideoCompressor = chkusevideocomp.Checked
        AxVideoCap1.CaptureMode = True
        ' The combo index is passed directly as the compressor number, so list order must match
        ' the control's compressor numbering; an empty selection passes -1.
        AxVideoCap1.VideoCompressor = CShort(cboVideoCompressor.SelectedIndex)
        AxVideoCap1.UseMp4EncoderPlugin = False
        SaveFileDialog1.Filter = "AVI File (*.avi)|*.avi"

        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        AxVideoCap1.CaptureFileName = SaveFileDialog1.FileName
        AxVideoCap1.PreviewCaptureAudio = chkpreviewaudio.Checked
        Dim result As Integer
        If chkusedefaultbuffer.Checked Then
            AxVideoCap1.IPCamSetBufferSize = 0
        Else
            AxVideoCap1.IPCamSetBufferSize = System.Convert.ToInt32(txtcustombuffer.Text)
        End If
        If cboIPCamURL.SelectedIndex = 3 Then
            result = AxVideoCap1.StartIPCamera(Text1.Text, txtUserID.Text, txtPass.Text)
        Else
            result = AxVideoCap1.StartIPCamera(cboIPCamURL.Text, txtUserID.Text, txtPass.Text)
        End If
        If result <> 1 Then
            If result = -8 Then MessageBox.Show("The URL is empty")
            If result = -7 Then MessageBox.Show("Video Compressor cannot use, please select another one")
            If result = -6 Then MessageBox.Show("Capture Filename empty")
            If result = -5 Then MessageBox.Show("General network error")
            If result = -4 Then MessageBox.Show("Authentication failure")
            If result = -3 Then MessageBox.Show("Invalid Stream, not support this stream")
            If result = -2 Then MessageBox.Show("Filter failure")
            If result = -1 Then MessageBox.Show("Create Graph failure")
        End If
        lblframerate.Text = AxVideoCap1.IPCamFrameRate.ToString
        lblwidth.Text = AxVideoCap1.IPCamWidth.ToString
        lblheight.Text = AxVideoCap1.IPCamHeight.ToString
    End Sub
    Private Sub cboIPCamURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboIPCamURL.Click

    End Sub
    ''' <summary>
    ''' The custom URL box is editable only while the "Custom" entry is selected.
    ''' </summary>
    Private Sub cboIPCamURL_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboIPCamURL.SelectedIndexChanged
        If cboIPCamURL.SelectedIndex = 3 Then
            Text1.Enabled = True
        Else
            Text1.Enabled = False

        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        AxVideoCap1.ShowFullScreen(True)
    End Sub

    ''' <summary>
    ''' Clears the stream statistics and arms the reconnect timer; the reconnect itself happens on
    ''' the next tick.
    ''' </summary>
    Private Sub AxVideoCap1_IPCamEndOfStream(ByVal sender As Object, ByVal e As System.EventArgs) Handles AxVideoCap1.IPCamEndOfStream
        ListBox1.Items.Add("End of stream")
        lblframerate.Text = "0"
        lblwidth.Text = "0"
        lblheight.Text = "0"
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Reconnect attempt that runs only while the reconnect box is checked; if it is unchecked the
    ''' timer stays enabled and keeps ticking.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If chkreconnect.Checked Then
            Dim i As Integer
            Dim result As Integer
            ' Starts from a stopped state; result begins at 0, so the first pass always tries to
            ' connect.
            AxVideoCap1.StopIPCamera()
            ' Four attempts at most (i from 0 to 3); once result becomes 1, the later passes do
            ' nothing.
            For i = 0 To 3
                If result <> 1 Then
                    If cboIPCamURL.SelectedIndex = 3 Then
                        result = AxVideoCap1.StartIPCamera(Text1.Text, txtUserID.Text, txtPass.Text)

                    Else
                        result = AxVideoCap1.StartIPCamera(cboIPCamURL.Text, txtUserID.Text, txtPass.Text)
                        ' Only the preset-URL branch refreshes the labels and leaves early on
                        ' success; with the custom URL the loop runs out its remaining passes
                        ' without retrying.
                        If result = 1 Then
                            lblframerate.Text = AxVideoCap1.IPCamFrameRate.ToString
                            lblwidth.Text = AxVideoCap1.IPCamWidth.ToString
                            lblheight.Text = AxVideoCap1.IPCamHeight.ToString
                            GoTo exitloop
                        End If
                    End If


                End If
            Next i
exitloop:
            ' The timer is disabled whether or not any attempt succeeded, so a further try needs
            ' another end-of-stream event.
            Timer1.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' The custom buffer text is editable only when the default buffer is not used.
    ''' </summary>
    Private Sub chkusedefaultbuffer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkusedefaultbuffer.CheckedChanged
        If chkusedefaultbuffer.Checked = True Then
            txtcustombuffer.Enabled = False
        Else
            txtcustombuffer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Records to MP4 through the encoder plugin, using fixed values of 720 by 480 and a bitrate
    ''' setting of 4600000.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        AxVideoCap1.StopIPCamera()
        AxVideoCap1.CaptureMode = True
        AxVideoCap1.UseMp4EncoderPlugin = True
        AxVideoCap1.Mp4Width = 720
        AxVideoCap1.Mp4Height = 480
        AxVideoCap1.Mp4Videobitrate = 4600000
        SaveFileDialog1.Filter = "MP4 File (*.mp4)|*.mp4"

        ' As with AVI, the camera is already stopped when the dialog opens, so cancelling leaves
        ' no stream running.
        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        AxVideoCap1.CaptureFileName = SaveFileDialog1.FileName
        AxVideoCap1.PreviewCaptureAudio = chkpreviewaudio.Checked
        Dim result As Integer
        If chkusedefaultbuffer.Checked Then
            AxVideoCap1.IPCamSetBufferSize = 0
        Else
            AxVideoCap1.IPCamSetBufferSize = System.Convert.ToInt32(txtcustombuffer.Text)
        End If
        If cboIPCamURL.SelectedIndex = 3 Then
            result = AxVideoCap1.StartIPCamera(Text1.Text, txtUserID.Text, txtPass.Text)
        Else
            result = AxVideoCap1.StartIPCamera(cboIPCamURL.Text, txtUserID.Text, txtPass.Text)
        End If
        If result <> 1 Then
            If result = -8 Then MessageBox.Show("The URL is empty")
            If result = -7 Then MessageBox.Show("Video Compressor cannot use, please select another one")
            If result = -6 Then MessageBox.Show("Capture Filename empty")
            If result = -5 Then MessageBox.Show("General network error")
            If result = -4 Then MessageBox.Show("Authentication failure")
            If result = -3 Then MessageBox.Show("Invalid Stream, not support this stream")
            If result = -2 Then MessageBox.Show("Filter failure")
            If result = -1 Then MessageBox.Show("Create Graph failure")
        End If
        lblframerate.Text = AxVideoCap1.IPCamFrameRate.ToString
        lblwidth.Text = AxVideoCap1.IPCamWidth.ToString
        lblheight.Text = AxVideoCap1.IPCamHeight.ToString
    End Sub
End Class
