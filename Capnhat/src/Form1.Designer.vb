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
        Me.BtCapnhat = New System.Windows.Forms.Button()
        Me.BtThoat = New System.Windows.Forms.Button()
        Me.lbxStatus = New System.Windows.Forms.Label()
        Me.corecompare = New System.Windows.Forms.Label()
        Me.yoursoundver = New System.Windows.Forms.Label()
        Me.yourgfxver = New System.Windows.Forms.Label()
        Me.yourcorever = New System.Windows.Forms.Label()
        Me.gfxver = New System.Windows.Forms.Label()
        Me.soundver = New System.Windows.Forms.Label()
        Me.corever = New System.Windows.Forms.Label()
        Me.pbrDownload = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BtCapnhat
        '
        Me.BtCapnhat.Location = New System.Drawing.Point(292, 269)
        Me.BtCapnhat.Margin = New System.Windows.Forms.Padding(5)
        Me.BtCapnhat.Name = "BtCapnhat"
        Me.BtCapnhat.Size = New System.Drawing.Size(125, 35)
        Me.BtCapnhat.TabIndex = 23
        Me.BtCapnhat.Text = "&Cập nhật"
        Me.BtCapnhat.UseVisualStyleBackColor = True
        Me.BtCapnhat.Visible = False
        '
        'BtThoat
        '
        Me.BtThoat.Enabled = False
        Me.BtThoat.Location = New System.Drawing.Point(434, 269)
        Me.BtThoat.Margin = New System.Windows.Forms.Padding(5)
        Me.BtThoat.Name = "BtThoat"
        Me.BtThoat.Size = New System.Drawing.Size(125, 35)
        Me.BtThoat.TabIndex = 22
        Me.BtThoat.Text = "&Thoát"
        Me.BtThoat.UseVisualStyleBackColor = True
        Me.BtThoat.Visible = False
        '
        'lbxStatus
        '
        Me.lbxStatus.AutoSize = True
        Me.lbxStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lbxStatus.Location = New System.Drawing.Point(261, 227)
        Me.lbxStatus.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lbxStatus.Name = "lbxStatus"
        Me.lbxStatus.Size = New System.Drawing.Size(42, 20)
        Me.lbxStatus.TabIndex = 20
        Me.lbxStatus.Text = "lbl%"
        Me.lbxStatus.Visible = False
        '
        'corecompare
        '
        Me.corecompare.AutoSize = True
        Me.corecompare.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.corecompare.ForeColor = System.Drawing.Color.Red
        Me.corecompare.Location = New System.Drawing.Point(18, 192)
        Me.corecompare.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.corecompare.Name = "corecompare"
        Me.corecompare.Size = New System.Drawing.Size(13, 18)
        Me.corecompare.TabIndex = 19
        Me.corecompare.Text = "."
        '
        'yoursoundver
        '
        Me.yoursoundver.AutoSize = True
        Me.yoursoundver.Location = New System.Drawing.Point(239, 118)
        Me.yoursoundver.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.yoursoundver.Name = "yoursoundver"
        Me.yoursoundver.Size = New System.Drawing.Size(168, 20)
        Me.yoursoundver.TabIndex = 18
        Me.yoursoundver.Text = "Your sound version:"
        Me.yoursoundver.Visible = False
        '
        'yourgfxver
        '
        Me.yourgfxver.AutoSize = True
        Me.yourgfxver.Location = New System.Drawing.Point(239, 155)
        Me.yourgfxver.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.yourgfxver.Name = "yourgfxver"
        Me.yourgfxver.Size = New System.Drawing.Size(178, 20)
        Me.yourgfxver.TabIndex = 17
        Me.yourgfxver.Text = "Your graphic verison:"
        Me.yourgfxver.Visible = False
        '
        'yourcorever
        '
        Me.yourcorever.AutoSize = True
        Me.yourcorever.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.yourcorever.Location = New System.Drawing.Point(17, 153)
        Me.yourcorever.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.yourcorever.Name = "yourcorever"
        Me.yourcorever.Size = New System.Drawing.Size(158, 20)
        Me.yourcorever.TabIndex = 16
        Me.yourcorever.Text = "Phiên bản hiện tại:"
        Me.yourcorever.Visible = False
        '
        'gfxver
        '
        Me.gfxver.AutoSize = True
        Me.gfxver.Location = New System.Drawing.Point(427, 153)
        Me.gfxver.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.gfxver.Name = "gfxver"
        Me.gfxver.Size = New System.Drawing.Size(143, 20)
        Me.gfxver.TabIndex = 15
        Me.gfxver.Text = "Graphic Version:"
        Me.gfxver.Visible = False
        '
        'soundver
        '
        Me.soundver.AutoSize = True
        Me.soundver.Location = New System.Drawing.Point(427, 118)
        Me.soundver.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.soundver.Name = "soundver"
        Me.soundver.Size = New System.Drawing.Size(132, 20)
        Me.soundver.TabIndex = 14
        Me.soundver.Text = "Sound Version:"
        Me.soundver.Visible = False
        '
        'corever
        '
        Me.corever.AutoSize = True
        Me.corever.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.corever.ForeColor = System.Drawing.Color.Blue
        Me.corever.Location = New System.Drawing.Point(17, 118)
        Me.corever.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.corever.Name = "corever"
        Me.corever.Size = New System.Drawing.Size(127, 20)
        Me.corever.TabIndex = 13
        Me.corever.Text = "Phiên bản mới:"
        Me.corever.Visible = False
        '
        'pbrDownload
        '
        Me.pbrDownload.BackColor = System.Drawing.Color.SkyBlue
        Me.pbrDownload.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.pbrDownload.Location = New System.Drawing.Point(21, 215)
        Me.pbrDownload.Margin = New System.Windows.Forms.Padding(5)
        Me.pbrDownload.Name = "pbrDownload"
        Me.pbrDownload.Size = New System.Drawing.Size(537, 44)
        Me.pbrDownload.TabIndex = 21
        Me.pbrDownload.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(12, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(318, 20)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Đang thực hiện tìm bản cập nhật mới..."
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(346, 63)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtCapnhat)
        Me.Controls.Add(Me.BtThoat)
        Me.Controls.Add(Me.lbxStatus)
        Me.Controls.Add(Me.corecompare)
        Me.Controls.Add(Me.yoursoundver)
        Me.Controls.Add(Me.yourgfxver)
        Me.Controls.Add(Me.yourcorever)
        Me.Controls.Add(Me.gfxver)
        Me.Controls.Add(Me.soundver)
        Me.Controls.Add(Me.corever)
        Me.Controls.Add(Me.pbrDownload)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(5)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cập nhật phiên bản mới"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtCapnhat As System.Windows.Forms.Button
    Friend WithEvents BtThoat As System.Windows.Forms.Button
    Friend WithEvents lbxStatus As System.Windows.Forms.Label
    Friend WithEvents corecompare As System.Windows.Forms.Label
    Friend WithEvents yoursoundver As System.Windows.Forms.Label
    Friend WithEvents yourgfxver As System.Windows.Forms.Label
    Friend WithEvents yourcorever As System.Windows.Forms.Label
    Friend WithEvents gfxver As System.Windows.Forms.Label
    Friend WithEvents soundver As System.Windows.Forms.Label
    Friend WithEvents corever As System.Windows.Forms.Label
    Private WithEvents pbrDownload As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
