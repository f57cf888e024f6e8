<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtnConnect = New System.Windows.Forms.Button()
        Me.lbResult = New System.Windows.Forms.ListBox()
        Me.btnS50_S70 = New System.Windows.Forms.Button()
        Me.btnContactlessCpu = New System.Windows.Forms.Button()
        Me.btnContactCpu = New System.Windows.Forms.Button()
        Me.btn_42 = New System.Windows.Forms.Button()
        Me.btn_102 = New System.Windows.Forms.Button()
        Me.btnMagc = New System.Windows.Forms.Button()
        Me.btnID = New System.Windows.Forms.Button()
        Me.btnDisconnect = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnE5557 = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnConnect
        '
        Me.BtnConnect.Location = New System.Drawing.Point(70, 40)
        Me.BtnConnect.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnConnect.Name = "BtnConnect"
        Me.BtnConnect.Size = New System.Drawing.Size(180, 40)
        Me.BtnConnect.TabIndex = 0
        Me.BtnConnect.Text = "Connect Reader"
        Me.BtnConnect.UseVisualStyleBackColor = True
        '
        'lbResult
        '
        Me.lbResult.FormattingEnabled = True
        Me.lbResult.ItemHeight = 17
        Me.lbResult.Location = New System.Drawing.Point(300, 40)
        Me.lbResult.Margin = New System.Windows.Forms.Padding(4)
        Me.lbResult.Name = "lbResult"
        Me.lbResult.ScrollAlwaysVisible = True
        Me.lbResult.Size = New System.Drawing.Size(671, 480)
        Me.lbResult.TabIndex = 1
        '
        'btnS50_S70
        '
        Me.btnS50_S70.Location = New System.Drawing.Point(70, 87)
        Me.btnS50_S70.Name = "btnS50_S70"
        Me.btnS50_S70.Size = New System.Drawing.Size(180, 40)
        Me.btnS50_S70.TabIndex = 2
        Me.btnS50_S70.Text = "S50/S70"
        Me.btnS50_S70.UseVisualStyleBackColor = True
        '
        'btnContactlessCpu
        '
        Me.btnContactlessCpu.Location = New System.Drawing.Point(70, 133)
        Me.btnContactlessCpu.Name = "btnContactlessCpu"
        Me.btnContactlessCpu.Size = New System.Drawing.Size(180, 40)
        Me.btnContactlessCpu.TabIndex = 3
        Me.btnContactlessCpu.Text = "Contactless CPU"
        Me.btnContactlessCpu.UseVisualStyleBackColor = True
        '
        'btnContactCpu
        '
        Me.btnContactCpu.Location = New System.Drawing.Point(70, 179)
        Me.btnContactCpu.Name = "btnContactCpu"
        Me.btnContactCpu.Size = New System.Drawing.Size(180, 40)
        Me.btnContactCpu.TabIndex = 4
        Me.btnContactCpu.Text = "Contact CPU"
        Me.btnContactCpu.UseVisualStyleBackColor = True
        '
        'btn_42
        '
        Me.btn_42.Location = New System.Drawing.Point(70, 225)
        Me.btn_42.Name = "btn_42"
        Me.btn_42.Size = New System.Drawing.Size(180, 40)
        Me.btn_42.TabIndex = 5
        Me.btn_42.Text = "SLE4442"
        Me.btn_42.UseVisualStyleBackColor = True
        '
        'btn_102
        '
        Me.btn_102.Location = New System.Drawing.Point(70, 271)
        Me.btn_102.Name = "btn_102"
        Me.btn_102.Size = New System.Drawing.Size(180, 40)
        Me.btn_102.TabIndex = 6
        Me.btn_102.Text = "AT88SC102"
        Me.btn_102.UseVisualStyleBackColor = True
        '
        'btnMagc
        '
        Me.btnMagc.Location = New System.Drawing.Point(70, 317)
        Me.btnMagc.Name = "btnMagc"
        Me.btnMagc.Size = New System.Drawing.Size(180, 40)
        Me.btnMagc.TabIndex = 7
        Me.btnMagc.Text = "Magnetic Strip Card"
        Me.btnMagc.UseVisualStyleBackColor = True
        '
        'btnID
        '
        Me.btnID.Location = New System.Drawing.Point(70, 377)
        Me.btnID.Name = "btnID"
        Me.btnID.Size = New System.Drawing.Size(180, 40)
        Me.btnID.TabIndex = 8
        Me.btnID.Text = "身份证"
        Me.btnID.UseVisualStyleBackColor = True
        '
        'btnDisconnect
        '
        Me.btnDisconnect.Location = New System.Drawing.Point(70, 480)
        Me.btnDisconnect.Name = "btnDisconnect"
        Me.btnDisconnect.Size = New System.Drawing.Size(180, 40)
        Me.btnDisconnect.TabIndex = 9
        Me.btnDisconnect.Text = "Disconnect"
        Me.btnDisconnect.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.Window
        Me.PictureBox1.Location = New System.Drawing.Point(847, 365)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(105, 136)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 10
        Me.PictureBox1.TabStop = False
        '
        'btnE5557
        '
        Me.btnE5557.Location = New System.Drawing.Point(70, 434)
        Me.btnE5557.Name = "btnE5557"
        Me.btnE5557.Size = New System.Drawing.Size(180, 40)
        Me.btnE5557.TabIndex = 11
        Me.btnE5557.Text = "E5557"
        Me.btnE5557.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1010, 561)
        Me.Controls.Add(Me.btnE5557)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnDisconnect)
        Me.Controls.Add(Me.btnID)
        Me.Controls.Add(Me.btnMagc)
        Me.Controls.Add(Me.btn_102)
        Me.Controls.Add(Me.btn_42)
        Me.Controls.Add(Me.btnContactCpu)
        Me.Controls.Add(Me.btnContactlessCpu)
        Me.Controls.Add(Me.btnS50_S70)
        Me.Controls.Add(Me.lbResult)
        Me.Controls.Add(Me.BtnConnect)
        Me.Font = New System.Drawing.Font("Consolas", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtnConnect As System.Windows.Forms.Button
    Friend WithEvents lbResult As System.Windows.Forms.ListBox
    Friend WithEvents btnS50_S70 As System.Windows.Forms.Button
    Friend WithEvents btnContactlessCpu As System.Windows.Forms.Button
    Friend WithEvents btnContactCpu As System.Windows.Forms.Button
    Friend WithEvents btn_42 As System.Windows.Forms.Button
    Friend WithEvents btn_102 As System.Windows.Forms.Button
    Friend WithEvents btnMagc As System.Windows.Forms.Button
    Friend WithEvents btnID As System.Windows.Forms.Button
    Friend WithEvents btnDisconnect As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnE5557 As System.Windows.Forms.Button

End Class
