<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginForm))
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox
        Me.labVersion = New System.Windows.Forms.Label
        Me.labResponse = New System.Windows.Forms.Label
        Me.btnConnect = New System.Windows.Forms.Button
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Image = CType(resources.GetObject("LogoPictureBox.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(165, 193)
        Me.LogoPictureBox.TabIndex = 0
        Me.LogoPictureBox.TabStop = False
        '
        'labVersion
        '
        Me.labVersion.Location = New System.Drawing.Point(174, 161)
        Me.labVersion.Name = "labVersion"
        Me.labVersion.Size = New System.Drawing.Size(107, 23)
        Me.labVersion.TabIndex = 8
        Me.labVersion.Text = "Version :"
        Me.labVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labResponse
        '
        Me.labResponse.ForeColor = System.Drawing.Color.Red
        Me.labResponse.Location = New System.Drawing.Point(172, 110)
        Me.labResponse.Name = "labResponse"
        Me.labResponse.Size = New System.Drawing.Size(218, 21)
        Me.labResponse.TabIndex = 6
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(223, 66)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(113, 41)
        Me.btnConnect.TabIndex = 9
        Me.btnConnect.Text = "Connect to Weather Server"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'LoginForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(401, 192)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.labVersion)
        Me.Controls.Add(Me.labResponse)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LoginForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Open Clouds"
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents labVersion As System.Windows.Forms.Label
    Friend WithEvents labResponse As System.Windows.Forms.Label
    Friend WithEvents btnConnect As System.Windows.Forms.Button
End Class
