<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Loading2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Loading2))
        Me.PanelFull = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblWaiting = New System.Windows.Forms.Label()
        Me.ProgressBarTime = New System.Windows.Forms.ProgressBar()
        Me.lblDownloadFileStatus = New System.Windows.Forms.Label()
        Me.bwUpdater = New System.ComponentModel.BackgroundWorker()
        Me.PanelFull.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelFull
        '
        Me.PanelFull.BackColor = System.Drawing.Color.Black
        Me.PanelFull.Controls.Add(Me.Panel1)
        Me.PanelFull.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFull.Location = New System.Drawing.Point(0, 0)
        Me.PanelFull.Name = "PanelFull"
        Me.PanelFull.Padding = New System.Windows.Forms.Padding(2)
        Me.PanelFull.Size = New System.Drawing.Size(358, 143)
        Me.PanelFull.TabIndex = 9
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.lblVersion)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lblWaiting)
        Me.Panel1.Controls.Add(Me.ProgressBarTime)
        Me.Panel1.Controls.Add(Me.lblDownloadFileStatus)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(2, 2)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(354, 139)
        Me.Panel1.TabIndex = 8
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lblVersion.Location = New System.Drawing.Point(18, 119)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(43, 13)
        Me.lblVersion.TabIndex = 8
        Me.lblVersion.Text = "ver.3.0 "
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(14, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(241, 20)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Hệ thống đang kiểm tra cập nhật"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblWaiting
        '
        Me.lblWaiting.AutoSize = True
        Me.lblWaiting.BackColor = System.Drawing.Color.Transparent
        Me.lblWaiting.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWaiting.ForeColor = System.Drawing.Color.LightGray
        Me.lblWaiting.Location = New System.Drawing.Point(15, 42)
        Me.lblWaiting.Name = "lblWaiting"
        Me.lblWaiting.Size = New System.Drawing.Size(127, 15)
        Me.lblWaiting.TabIndex = 7
        Me.lblWaiting.Text = "Vui lòng chờ giây lát...."
        '
        'ProgressBarTime
        '
        Me.ProgressBarTime.BackColor = System.Drawing.Color.White
        Me.ProgressBarTime.ForeColor = System.Drawing.Color.White
        Me.ProgressBarTime.Location = New System.Drawing.Point(18, 74)
        Me.ProgressBarTime.MarqueeAnimationSpeed = 30
        Me.ProgressBarTime.Maximum = 2000
        Me.ProgressBarTime.Name = "ProgressBarTime"
        Me.ProgressBarTime.Size = New System.Drawing.Size(319, 3)
        Me.ProgressBarTime.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBarTime.TabIndex = 4
        '
        'lblDownloadFileStatus
        '
        Me.lblDownloadFileStatus.AutoSize = True
        Me.lblDownloadFileStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblDownloadFileStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDownloadFileStatus.ForeColor = System.Drawing.Color.Gainsboro
        Me.lblDownloadFileStatus.Location = New System.Drawing.Point(18, 93)
        Me.lblDownloadFileStatus.Name = "lblDownloadFileStatus"
        Me.lblDownloadFileStatus.Size = New System.Drawing.Size(108, 13)
        Me.lblDownloadFileStatus.TabIndex = 5
        Me.lblDownloadFileStatus.Text = "Checking new files ..."
        Me.lblDownloadFileStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'bwUpdater
        '
        Me.bwUpdater.WorkerReportsProgress = True
        Me.bwUpdater.WorkerSupportsCancellation = True
        '
        'Loading2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(358, 143)
        Me.Controls.Add(Me.PanelFull)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Loading2"
        Me.Opacity = 0.8R
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Loading"
        Me.PanelFull.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblWaiting As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblDownloadFileStatus As System.Windows.Forms.Label
    Friend WithEvents ProgressBarTime As System.Windows.Forms.ProgressBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelFull As System.Windows.Forms.Panel
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents bwUpdater As System.ComponentModel.BackgroundWorker
End Class
