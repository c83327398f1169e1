<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.tsLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.fsuipcStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.WebBrowser2 = New System.Windows.Forms.WebBrowser()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.butStart = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssETime = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.panel_SendFlightReport = New System.Windows.Forms.Panel()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.chkViewFlightReport = New System.Windows.Forms.CheckBox()
        Me.txtPirep = New System.Windows.Forms.TextBox()
        Me.but_SendFlightReport = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panel_SendFlightReport.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer3
        '
        Me.Timer3.Enabled = True
        Me.Timer3.Interval = 1000
        '
        'tsLabel2
        '
        Me.tsLabel2.BackColor = System.Drawing.Color.LightGray
        Me.tsLabel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tsLabel2.BorderStyle = System.Windows.Forms.Border3DStyle.Adjust
        Me.tsLabel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsLabel2.Name = "tsLabel2"
        Me.tsLabel2.Size = New System.Drawing.Size(351, 24)
        Me.tsLabel2.Spring = True
        Me.tsLabel2.Text = "Thank you for using fsACARS :)"
        Me.tsLabel2.ToolTipText = "Click here to check for updates in your browser."
        '
        'fsuipcStatus
        '
        Me.fsuipcStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.fsuipcStatus.Name = "fsuipcStatus"
        Me.fsuipcStatus.Size = New System.Drawing.Size(63, 24)
        Me.fsuipcStatus.Text = " FSUIPC "
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(-100, 302)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 17)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "___"
        '
        'WebBrowser2
        '
        Me.WebBrowser2.Location = New System.Drawing.Point(1113, 179)
        Me.WebBrowser2.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser2.Name = "WebBrowser2"
        Me.WebBrowser2.Size = New System.Drawing.Size(264, 153)
        Me.WebBrowser2.TabIndex = 32
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.PictureBox1.ErrorImage = CType(resources.GetObject("PictureBox1.ErrorImage"), System.Drawing.Image)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 20)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(300, 186)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 31
        Me.PictureBox1.TabStop = False
        '
        'ListBox1
        '
        Me.ListBox1.BackColor = System.Drawing.Color.LightBlue
        Me.ListBox1.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 17
        Me.ListBox1.Location = New System.Drawing.Point(15, 222)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(467, 191)
        Me.ListBox1.TabIndex = 28
        Me.ListBox1.TabStop = False
        Me.ListBox1.UseTabStops = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Location = New System.Drawing.Point(1113, 20)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(264, 153)
        Me.WebBrowser1.TabIndex = 25
        '
        'butStart
        '
        Me.butStart.BackColor = System.Drawing.Color.ForestGreen
        Me.butStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butStart.Location = New System.Drawing.Point(333, 168)
        Me.butStart.Name = "butStart"
        Me.butStart.Size = New System.Drawing.Size(149, 38)
        Me.butStart.TabIndex = 1
        Me.butStart.Text = "S T A R T"
        Me.butStart.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(327, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 17)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "PASSWORD"
        '
        'txtPassword
        '
        Me.txtPassword.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassword.ForeColor = System.Drawing.Color.Olive
        Me.txtPassword.Location = New System.Drawing.Point(330, 122)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(152, 27)
        Me.txtPassword.TabIndex = 79
        '
        'txtUsername
        '
        Me.txtUsername.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtUsername.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUsername.Location = New System.Drawing.Point(330, 50)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(152, 27)
        Me.txtUsername.TabIndex = 78
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.fsuipcStatus, Me.ToolStripStatusLabel2, Me.tsLabel2, Me.ToolStripStatusLabel1, Me.tssETime})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 437)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(499, 29)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 27
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(13, 24)
        Me.ToolStripStatusLabel2.Text = "|"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Enabled = False
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(13, 24)
        Me.ToolStripStatusLabel1.Text = "|"
        '
        'tssETime
        '
        Me.tssETime.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.tssETime.BorderStyle = System.Windows.Forms.Border3DStyle.Adjust
        Me.tssETime.Name = "tssETime"
        Me.tssETime.Size = New System.Drawing.Size(44, 24)
        Me.tssETime.Text = "00:00"
        Me.tssETime.ToolTipText = "Elapsed time"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(327, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(98, 17)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "USER NAME"
        '
        'Button1
        '
        Me.Button1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Button1.BackColor = System.Drawing.Color.Green
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Location = New System.Drawing.Point(512, 348)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(22, 57)
        Me.Button1.TabIndex = 34
        Me.Button1.UseVisualStyleBackColor = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(1016, 12)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(551, 496)
        Me.PictureBox2.TabIndex = 35
        Me.PictureBox2.TabStop = False
        '
        'Timer2
        '
        Me.Timer2.Interval = 200
        '
        'panel_SendFlightReport
        '
        Me.panel_SendFlightReport.BackColor = System.Drawing.SystemColors.Info
        Me.panel_SendFlightReport.Controls.Add(Me.ProgressBar1)
        Me.panel_SendFlightReport.Controls.Add(Me.chkViewFlightReport)
        Me.panel_SendFlightReport.Controls.Add(Me.txtPirep)
        Me.panel_SendFlightReport.Controls.Add(Me.but_SendFlightReport)
        Me.panel_SendFlightReport.Location = New System.Drawing.Point(540, 12)
        Me.panel_SendFlightReport.Name = "panel_SendFlightReport"
        Me.panel_SendFlightReport.Size = New System.Drawing.Size(470, 410)
        Me.panel_SendFlightReport.TabIndex = 36
        '
        'ProgressBar1
        '
        Me.ProgressBar1.ForeColor = System.Drawing.Color.Teal
        Me.ProgressBar1.Location = New System.Drawing.Point(23, 244)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(431, 26)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.TabIndex = 36
        '
        'chkViewFlightReport
        '
        Me.chkViewFlightReport.AutoSize = True
        Me.chkViewFlightReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkViewFlightReport.Location = New System.Drawing.Point(23, 352)
        Me.chkViewFlightReport.Name = "chkViewFlightReport"
        Me.chkViewFlightReport.Size = New System.Drawing.Size(249, 24)
        Me.chkViewFlightReport.TabIndex = 35
        Me.chkViewFlightReport.Text = "View flight report in browser?"
        Me.chkViewFlightReport.UseVisualStyleBackColor = True
        '
        'txtPirep
        '
        Me.txtPirep.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPirep.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPirep.ForeColor = System.Drawing.Color.Black
        Me.txtPirep.Location = New System.Drawing.Point(23, 26)
        Me.txtPirep.Multiline = True
        Me.txtPirep.Name = "txtPirep"
        Me.txtPirep.Size = New System.Drawing.Size(431, 212)
        Me.txtPirep.TabIndex = 34
        Me.txtPirep.Text = "Comments (optional):"
        '
        'but_SendFlightReport
        '
        Me.but_SendFlightReport.BackColor = System.Drawing.Color.LimeGreen
        Me.but_SendFlightReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.but_SendFlightReport.Location = New System.Drawing.Point(23, 276)
        Me.but_SendFlightReport.Name = "but_SendFlightReport"
        Me.but_SendFlightReport.Size = New System.Drawing.Size(431, 59)
        Me.but_SendFlightReport.TabIndex = 33
        Me.but_SendFlightReport.Text = "SEND FLIGHT REPORT"
        Me.but_SendFlightReport.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(540, 442)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(200, 100)
        Me.Panel1.TabIndex = 37
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(499, 466)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.panel_SendFlightReport)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.WebBrowser2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.butStart)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUsername)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "fsACARS loading..."
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panel_SendFlightReport.ResumeLayout(False)
        Me.panel_SendFlightReport.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer3 As Timer
    Friend WithEvents tsLabel2 As ToolStripStatusLabel
    Friend WithEvents fsuipcStatus As ToolStripStatusLabel
    Friend WithEvents Label3 As Label
    Friend WithEvents WebBrowser2 As WebBrowser
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents txtPirepOLD As TextBox
    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents WebBrowser1 As WebBrowser
    Friend WithEvents butStart As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents txtPassword As TextBox
    Friend WithEvents txtUsername As TextBox
    Friend WithEvents Timer1 As Timer
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents Label1 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As ToolStripStatusLabel
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents tssETime As ToolStripStatusLabel
    Friend WithEvents Timer2 As Timer
    Friend WithEvents panel_SendFlightReport As Panel
    Friend WithEvents but_SendFlightReport As Button
    Friend WithEvents txtPirep As TextBox
    Friend WithEvents chkViewFlightReport As CheckBox
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents Panel1 As Panel
End Class
