<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class Main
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.LabelFSX = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripFSXStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.txtMessages = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TimerBackground = New System.Windows.Forms.Timer(Me.components)
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.LabVersion = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabWeather = New System.Windows.Forms.TabPage
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnFSXWeather = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.chkLimitVisibility = New System.Windows.Forms.CheckBox
        Me.chkHighClouds = New System.Windows.Forms.CheckBox
        Me.chkCoverFog = New System.Windows.Forms.CheckBox
        Me.btnCalsaViaWeather = New System.Windows.Forms.Button
        Me.TabWelvavel = New System.Windows.Forms.TabPage
        Me.txtFormatMetar = New System.Windows.Forms.TextBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.txtDelay = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.btnNearestWeatherObservation = New System.Windows.Forms.Button
        Me.DGAirports = New System.Windows.Forms.DataGridView
        Me.txtMETAR = New System.Windows.Forms.TextBox
        Me.btnWeather = New System.Windows.Forms.Button
        Me.timerWeatherUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.timerBackgroundMetar = New System.Windows.Forms.Timer(Me.components)
        Me.labelHelp = New System.Windows.Forms.Label
        Me.StatusStrip.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tabWeather.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabWelvavel.SuspendLayout()
        CType(Me.DGAirports, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LabelFSX, Me.ToolStripFSXStatus})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 416)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(554, 22)
        Me.StatusStrip.TabIndex = 3
        Me.StatusStrip.Text = "StatusStrip"
        '
        'LabelFSX
        '
        Me.LabelFSX.Name = "LabelFSX"
        Me.LabelFSX.Size = New System.Drawing.Size(67, 17)
        Me.LabelFSX.Text = "FSXStatus : "
        '
        'ToolStripFSXStatus
        '
        Me.ToolStripFSXStatus.ForeColor = System.Drawing.Color.Red
        Me.ToolStripFSXStatus.Name = "ToolStripFSXStatus"
        Me.ToolStripFSXStatus.Size = New System.Drawing.Size(49, 17)
        Me.ToolStripFSXStatus.Text = "Off Line"
        '
        'txtMessages
        '
        Me.txtMessages.Location = New System.Drawing.Point(16, 258)
        Me.txtMessages.Multiline = True
        Me.txtMessages.Name = "txtMessages"
        Me.txtMessages.Size = New System.Drawing.Size(514, 136)
        Me.txtMessages.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 242)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Messages"
        '
        'TimerBackground
        '
        Me.TimerBackground.Enabled = True
        Me.TimerBackground.Interval = 2000
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(434, 397)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(96, 13)
        Me.LinkLabel1.TabIndex = 9
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.calsavia.co.uk"
        '
        'LabVersion
        '
        Me.LabVersion.AutoSize = True
        Me.LabVersion.Location = New System.Drawing.Point(16, 397)
        Me.LabVersion.Name = "LabVersion"
        Me.LabVersion.Size = New System.Drawing.Size(41, 13)
        Me.LabVersion.TabIndex = 12
        Me.LabVersion.Text = "Set Me"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabWeather)
        Me.TabControl1.Controls.Add(Me.TabWelvavel)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(518, 193)
        Me.TabControl1.TabIndex = 31
        '
        'tabWeather
        '
        Me.tabWeather.Controls.Add(Me.Panel2)
        Me.tabWeather.Controls.Add(Me.Panel1)
        Me.tabWeather.Location = New System.Drawing.Point(4, 22)
        Me.tabWeather.Name = "tabWeather"
        Me.tabWeather.Size = New System.Drawing.Size(510, 167)
        Me.tabWeather.TabIndex = 2
        Me.tabWeather.Text = "Weather"
        Me.tabWeather.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.btnFSXWeather)
        Me.Panel2.Location = New System.Drawing.Point(286, 17)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(207, 133)
        Me.Panel2.TabIndex = 40
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(126, 39)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "Just stops this program" & vbCrLf & "from getting new weather" & vbCrLf & "every 5 minutes"
        '
        'btnFSXWeather
        '
        Me.btnFSXWeather.Location = New System.Drawing.Point(22, 89)
        Me.btnFSXWeather.Name = "btnFSXWeather"
        Me.btnFSXWeather.Size = New System.Drawing.Size(167, 23)
        Me.btnFSXWeather.TabIndex = 38
        Me.btnFSXWeather.Text = "Stop Clouds"
        Me.btnFSXWeather.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkLimitVisibility)
        Me.Panel1.Controls.Add(Me.chkHighClouds)
        Me.Panel1.Controls.Add(Me.chkCoverFog)
        Me.Panel1.Controls.Add(Me.btnCalsaViaWeather)
        Me.Panel1.Location = New System.Drawing.Point(16, 17)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(264, 133)
        Me.Panel1.TabIndex = 39
        '
        'chkLimitVisibility
        '
        Me.chkLimitVisibility.AutoSize = True
        Me.chkLimitVisibility.Location = New System.Drawing.Point(13, 66)
        Me.chkLimitVisibility.Name = "chkLimitVisibility"
        Me.chkLimitVisibility.Size = New System.Drawing.Size(86, 17)
        Me.chkLimitVisibility.TabIndex = 40
        Me.chkLimitVisibility.Text = "Limit Visibility"
        Me.chkLimitVisibility.UseVisualStyleBackColor = True
        '
        'chkHighClouds
        '
        Me.chkHighClouds.AutoSize = True
        Me.chkHighClouds.Location = New System.Drawing.Point(13, 43)
        Me.chkHighClouds.Name = "chkHighClouds"
        Me.chkHighClouds.Size = New System.Drawing.Size(195, 17)
        Me.chkHighClouds.TabIndex = 39
        Me.chkHighClouds.Text = "Generate Random high level clouds"
        Me.chkHighClouds.UseVisualStyleBackColor = True
        '
        'chkCoverFog
        '
        Me.chkCoverFog.AutoSize = True
        Me.chkCoverFog.Location = New System.Drawing.Point(13, 20)
        Me.chkCoverFog.Name = "chkCoverFog"
        Me.chkCoverFog.Size = New System.Drawing.Size(156, 17)
        Me.chkCoverFog.TabIndex = 38
        Me.chkCoverFog.Text = "Cover Fog Layer with Cloud"
        Me.chkCoverFog.UseVisualStyleBackColor = True
        '
        'btnCalsaViaWeather
        '
        Me.btnCalsaViaWeather.Location = New System.Drawing.Point(3, 89)
        Me.btnCalsaViaWeather.Name = "btnCalsaViaWeather"
        Me.btnCalsaViaWeather.Size = New System.Drawing.Size(252, 23)
        Me.btnCalsaViaWeather.TabIndex = 37
        Me.btnCalsaViaWeather.Text = "Push to Start Open Clouds"
        Me.btnCalsaViaWeather.UseVisualStyleBackColor = True
        '
        'TabWelvavel
        '
        Me.TabWelvavel.Controls.Add(Me.txtFormatMetar)
        Me.TabWelvavel.Controls.Add(Me.Button3)
        Me.TabWelvavel.Controls.Add(Me.txtDelay)
        Me.TabWelvavel.Controls.Add(Me.Button1)
        Me.TabWelvavel.Controls.Add(Me.btnNearestWeatherObservation)
        Me.TabWelvavel.Controls.Add(Me.DGAirports)
        Me.TabWelvavel.Controls.Add(Me.txtMETAR)
        Me.TabWelvavel.Controls.Add(Me.btnWeather)
        Me.TabWelvavel.Location = New System.Drawing.Point(4, 22)
        Me.TabWelvavel.Name = "TabWelvavel"
        Me.TabWelvavel.Size = New System.Drawing.Size(510, 167)
        Me.TabWelvavel.TabIndex = 3
        Me.TabWelvavel.Text = "Welvavel's Sneaky Page"
        Me.TabWelvavel.UseVisualStyleBackColor = True
        '
        'txtFormatMetar
        '
        Me.txtFormatMetar.Location = New System.Drawing.Point(70, 42)
        Me.txtFormatMetar.Name = "txtFormatMetar"
        Me.txtFormatMetar.Size = New System.Drawing.Size(287, 20)
        Me.txtFormatMetar.TabIndex = 42
        Me.txtFormatMetar.Text = "GLOB"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(397, 42)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(50, 26)
        Me.Button3.TabIndex = 41
        Me.Button3.Text = "Test"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'txtDelay
        '
        Me.txtDelay.Location = New System.Drawing.Point(13, 12)
        Me.txtDelay.Name = "txtDelay"
        Me.txtDelay.Size = New System.Drawing.Size(51, 20)
        Me.txtDelay.TabIndex = 40
        Me.txtDelay.Text = "0"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(397, 64)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 29)
        Me.Button1.TabIndex = 39
        Me.Button1.Text = "Fake Timer"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnNearestWeatherObservation
        '
        Me.btnNearestWeatherObservation.Location = New System.Drawing.Point(397, 121)
        Me.btnNearestWeatherObservation.Name = "btnNearestWeatherObservation"
        Me.btnNearestWeatherObservation.Size = New System.Drawing.Size(100, 29)
        Me.btnNearestWeatherObservation.TabIndex = 38
        Me.btnNearestWeatherObservation.Text = "Nearest weather"
        Me.btnNearestWeatherObservation.UseVisualStyleBackColor = True
        '
        'DGAirports
        '
        Me.DGAirports.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGAirports.Location = New System.Drawing.Point(13, 64)
        Me.DGAirports.Name = "DGAirports"
        Me.DGAirports.Size = New System.Drawing.Size(376, 95)
        Me.DGAirports.TabIndex = 36
        '
        'txtMETAR
        '
        Me.txtMETAR.Location = New System.Drawing.Point(70, 12)
        Me.txtMETAR.Name = "txtMETAR"
        Me.txtMETAR.Size = New System.Drawing.Size(287, 20)
        Me.txtMETAR.TabIndex = 35
        Me.txtMETAR.Text = "GLOB"
        '
        'btnWeather
        '
        Me.btnWeather.Location = New System.Drawing.Point(397, 7)
        Me.btnWeather.Name = "btnWeather"
        Me.btnWeather.Size = New System.Drawing.Size(100, 29)
        Me.btnWeather.TabIndex = 34
        Me.btnWeather.Text = "Weather"
        Me.btnWeather.UseVisualStyleBackColor = True
        '
        'timerWeatherUpdate
        '
        Me.timerWeatherUpdate.Interval = 300000
        '
        'timerBackgroundMetar
        '
        Me.timerBackgroundMetar.Interval = 50
        '
        'labelHelp
        '
        Me.labelHelp.AutoSize = True
        Me.labelHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelHelp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHelp.Location = New System.Drawing.Point(1, 303)
        Me.labelHelp.Name = "labelHelp"
        Me.labelHelp.Size = New System.Drawing.Size(89, 16)
        Me.labelHelp.TabIndex = 32
        Me.labelHelp.Text = "Label Helper "
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(554, 438)
        Me.Controls.Add(Me.labelHelp)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.LabVersion)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtMessages)
        Me.Controls.Add(Me.StatusStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(570, 476)
        Me.MinimumSize = New System.Drawing.Size(570, 476)
        Me.Name = "Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Open Clouds"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.tabWeather.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabWelvavel.ResumeLayout(False)
        Me.TabWelvavel.PerformLayout()
        CType(Me.DGAirports, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents LabelFSX As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripFSXStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents txtMessages As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TimerBackground As System.Windows.Forms.Timer
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LabVersion As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabWeather As System.Windows.Forms.TabPage
    Friend WithEvents timerWeatherUpdate As System.Windows.Forms.Timer
    Friend WithEvents TabWelvavel As System.Windows.Forms.TabPage
    Friend WithEvents DGAirports As System.Windows.Forms.DataGridView
    Friend WithEvents txtMETAR As System.Windows.Forms.TextBox
    Friend WithEvents btnWeather As System.Windows.Forms.Button
    Friend WithEvents btnNearestWeatherObservation As System.Windows.Forms.Button
    Friend WithEvents btnFSXWeather As System.Windows.Forms.Button
    Friend WithEvents btnCalsaViaWeather As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkLimitVisibility As System.Windows.Forms.CheckBox
    Friend WithEvents chkHighClouds As System.Windows.Forms.CheckBox
    Friend WithEvents chkCoverFog As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtDelay As System.Windows.Forms.TextBox
    Friend WithEvents timerBackgroundMetar As System.Windows.Forms.Timer
    Friend WithEvents labelHelp As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents txtFormatMetar As System.Windows.Forms.TextBox
End Class
