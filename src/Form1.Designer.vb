Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Command2 As System.Windows.Forms.Button
    Public WithEvents Command1 As System.Windows.Forms.Button
    Public WithEvents Text1 As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPass As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboVideoCompressor As System.Windows.Forms.ComboBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents AxVideoCap1 As AxVIDEOCAPLib.AxVideoCap
    Friend WithEvents cboIPCamURL As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkpreviewaudio As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents lblframerate As System.Windows.Forms.Label
    Private WithEvents label8 As System.Windows.Forms.Label
    Private WithEvents lblheight As System.Windows.Forms.Label
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents lblwidth As System.Windows.Forms.Label
    Private WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkreconnect As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents txtcustombuffer As System.Windows.Forms.TextBox
    Friend WithEvents chkusedefaultbuffer As System.Windows.Forms.CheckBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents chkusevideocomp As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Command2 = New System.Windows.Forms.Button
        Me.Command1 = New System.Windows.Forms.Button
        Me.Text1 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPass = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.chkusevideocomp = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cboVideoCompressor = New System.Windows.Forms.ComboBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.AxVideoCap1 = New AxVIDEOCAPLib.AxVideoCap
        Me.cboIPCamURL = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.chkpreviewaudio = New System.Windows.Forms.CheckBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblframerate = New System.Windows.Forms.Label
        Me.label8 = New System.Windows.Forms.Label
        Me.lblheight = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblwidth = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.chkreconnect = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.txtcustombuffer = New System.Windows.Forms.TextBox
        Me.chkusedefaultbuffer = New System.Windows.Forms.CheckBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Button4 = New System.Windows.Forms.Button
        CType(Me.AxVideoCap1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Command2
        '
        Me.Command2.BackColor = System.Drawing.SystemColors.Control
        Me.Command2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command2.Location = New System.Drawing.Point(194, 513)
        Me.Command2.Name = "Command2"
        Me.Command2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command2.Size = New System.Drawing.Size(104, 33)
        Me.Command2.TabIndex = 3
        Me.Command2.Text = "Stop"
        Me.Command2.UseVisualStyleBackColor = False
        '
        'Command1
        '
        Me.Command1.BackColor = System.Drawing.SystemColors.Control
        Me.Command1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Command1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command1.Location = New System.Drawing.Point(34, 513)
        Me.Command1.Name = "Command1"
        Me.Command1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command1.Size = New System.Drawing.Size(153, 33)
        Me.Command1.TabIndex = 2
        Me.Command1.Text = "Start Capture IP Camera"
        Me.Command1.UseVisualStyleBackColor = False
        '
        'Text1
        '
        Me.Text1.AcceptsReturn = True
        Me.Text1.BackColor = System.Drawing.SystemColors.Window
        Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text1.Enabled = False
        Me.Text1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text1.Location = New System.Drawing.Point(81, 60)
        Me.Text1.MaxLength = 0
        Me.Text1.Name = "Text1"
        Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text1.Size = New System.Drawing.Size(409, 20)
        Me.Text1.TabIndex = 1
        Me.Text1.Text = "http://203.0.113.10:80/cgi-bin/viewer/video.jpg"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(529, 21)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "URL of IP Camera e.g. http://203.0.113.13:80/mjpg/video.mjpg?resolution=640x480"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(17, 86)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 16)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "User Name"
        '
        'txtUserID
        '
        Me.txtUserID.Location = New System.Drawing.Point(81, 86)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(72, 18)
        Me.txtUserID.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(177, 86)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Password"
        '
        'txtPass
        '
        Me.txtPass.Location = New System.Drawing.Point(241, 86)
        Me.txtPass.Name = "txtPass"
        Me.txtPass.Size = New System.Drawing.Size(72, 18)
        Me.txtPass.TabIndex = 10
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(314, 513)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(112, 32)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "Snapshot"
        '
        'chkusevideocomp
        '
        Me.chkusevideocomp.Checked = True
        Me.chkusevideocomp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkusevideocomp.Location = New System.Drawing.Point(563, 441)
        Me.chkusevideocomp.Name = "chkusevideocomp"
        Me.chkusevideocomp.Size = New System.Drawing.Size(168, 24)
        Me.chkusevideocomp.TabIndex = 12
        Me.chkusevideocomp.Text = "Use Video Compressor"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(565, 467)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(168, 24)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Video Compressor"
        '
        'cboVideoCompressor
        '
        Me.cboVideoCompressor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVideoCompressor.Location = New System.Drawing.Point(563, 492)
        Me.cboVideoCompressor.Name = "cboVideoCompressor"
        Me.cboVideoCompressor.Size = New System.Drawing.Size(184, 20)
        Me.cboVideoCompressor.TabIndex = 14
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(555, 514)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(224, 33)
        Me.Button2.TabIndex = 15
        Me.Button2.Text = "Start Capture IP Camera and Capture to AVI"
        '
        'AxVideoCap1
        '
        Me.AxVideoCap1.Enabled = True
        Me.AxVideoCap1.Location = New System.Drawing.Point(19, 123)
        Me.AxVideoCap1.Name = "AxVideoCap1"
        Me.AxVideoCap1.OcxState = CType(resources.GetObject("AxVideoCap1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxVideoCap1.Size = New System.Drawing.Size(390, 356)
        Me.AxVideoCap1.TabIndex = 16
        '
        'cboIPCamURL
        '
        Me.cboIPCamURL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIPCamURL.FormattingEnabled = True
        Me.cboIPCamURL.Location = New System.Drawing.Point(12, 33)
        Me.cboIPCamURL.Name = "cboIPCamURL"
        Me.cboIPCamURL.Size = New System.Drawing.Size(414, 20)
        Me.cboIPCamURL.TabIndex = 17
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 60)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 12)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "Custom URL"
        '
        'chkpreviewaudio
        '
        Me.chkpreviewaudio.AutoSize = True
        Me.chkpreviewaudio.Location = New System.Drawing.Point(34, 564)
        Me.chkpreviewaudio.Name = "chkpreviewaudio"
        Me.chkpreviewaudio.Size = New System.Drawing.Size(83, 16)
        Me.chkpreviewaudio.TabIndex = 19
        Me.chkpreviewaudio.Text = "Preview Audio"
        Me.chkpreviewaudio.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(432, 514)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(112, 32)
        Me.Button3.TabIndex = 22
        Me.Button3.Text = "Show full screen"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(400, 595)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(150, 12)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "Press ESC to close the full screen"
        '
        'lblframerate
        '
        Me.lblframerate.AutoSize = True
        Me.lblframerate.Location = New System.Drawing.Point(689, 411)
        Me.lblframerate.Name = "lblframerate"
        Me.lblframerate.Size = New System.Drawing.Size(10, 12)
        Me.lblframerate.TabIndex = 91
        Me.lblframerate.Text = "0"
        '
        'label8
        '
        Me.label8.AutoSize = True
        Me.label8.Location = New System.Drawing.Point(601, 411)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(58, 12)
        Me.label8.TabIndex = 90
        Me.label8.Text = "Frame Rate:"
        '
        'lblheight
        '
        Me.lblheight.AutoSize = True
        Me.lblheight.Location = New System.Drawing.Point(558, 411)
        Me.lblheight.Name = "lblheight"
        Me.lblheight.Size = New System.Drawing.Size(10, 12)
        Me.lblheight.TabIndex = 89
        Me.lblheight.Text = "0"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(540, 411)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(10, 12)
        Me.Label9.TabIndex = 88
        Me.Label9.Text = "X"
        '
        'lblwidth
        '
        Me.lblwidth.AutoSize = True
        Me.lblwidth.Location = New System.Drawing.Point(509, 411)
        Me.lblwidth.Name = "lblwidth"
        Me.lblwidth.Size = New System.Drawing.Size(10, 12)
        Me.lblwidth.TabIndex = 87
        Me.lblwidth.Text = "0"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(433, 411)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(52, 12)
        Me.Label10.TabIndex = 86
        Me.Label10.Text = "Resolution:"
        '
        'chkreconnect
        '
        Me.chkreconnect.AutoSize = True
        Me.chkreconnect.Checked = True
        Me.chkreconnect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkreconnect.Location = New System.Drawing.Point(435, 372)
        Me.chkreconnect.Name = "chkreconnect"
        Me.chkreconnect.Size = New System.Drawing.Size(173, 16)
        Me.chkreconnect.TabIndex = 85
        Me.chkreconnect.Text = "Auto reconnect when end of stream"
        Me.chkreconnect.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(433, 111)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(92, 12)
        Me.Label11.TabIndex = 84
        Me.Label11.Text = "End of stream event"
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 12
        Me.ListBox1.Location = New System.Drawing.Point(435, 138)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(205, 160)
        Me.ListBox1.TabIndex = 83
        '
        'txtcustombuffer
        '
        Me.txtcustombuffer.Enabled = False
        Me.txtcustombuffer.Location = New System.Drawing.Point(424, 83)
        Me.txtcustombuffer.Name = "txtcustombuffer"
        Me.txtcustombuffer.Size = New System.Drawing.Size(44, 18)
        Me.txtcustombuffer.TabIndex = 93
        Me.txtcustombuffer.Text = "5000000"
        '
        'chkusedefaultbuffer
        '
        Me.chkusedefaultbuffer.AutoSize = True
        Me.chkusedefaultbuffer.Checked = True
        Me.chkusedefaultbuffer.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkusedefaultbuffer.Location = New System.Drawing.Point(323, 83)
        Me.chkusedefaultbuffer.Name = "chkusedefaultbuffer"
        Me.chkusedefaultbuffer.Size = New System.Drawing.Size(102, 16)
        Me.chkusedefaultbuffer.TabIndex = 92
        Me.chkusedefaultbuffer.Text = "Use default buffer"
        Me.chkusedefaultbuffer.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 3000
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(555, 564)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(224, 33)
        Me.Button4.TabIndex = 94
        Me.Button4.Text = "Start Capture IP Camera and Capture to MP4"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(4, 11)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1284, 682)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.txtcustombuffer)
        Me.Controls.Add(Me.chkusedefaultbuffer)
        Me.Controls.Add(Me.lblframerate)
        Me.Controls.Add(Me.label8)
        Me.Controls.Add(Me.lblheight)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.lblwidth)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.chkreconnect)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.chkpreviewaudio)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cboIPCamURL)
        Me.Controls.Add(Me.AxVideoCap1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.cboVideoCompressor)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkusevideocomp)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtPass)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtUserID)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Command2)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.Text1)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(4, 30)
        Me.Name = "Form1"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "IP Camera"
        CType(Me.AxVideoCap1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
