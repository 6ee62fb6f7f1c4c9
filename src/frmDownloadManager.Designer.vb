<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmDownloadManager
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnStart = New System.Windows.Forms.ToolStripButton()
        Me.btnPause = New System.Windows.Forms.ToolStripButton()
        Me.btnRemove = New System.Windows.Forms.ToolStripButton()
        Me.btnOpenFolder = New System.Windows.Forms.ToolStripButton()
        Me.lvDownload = New LightMV.DownloadListview()
        Me.colId = New System.Windows.Forms.ColumnHeader()
        Me.colTitle = New System.Windows.Forms.ColumnHeader()
        Me.colSize = New System.Windows.Forms.ColumnHeader()
        Me.colProgress = New System.Windows.Forms.ColumnHeader()
        Me.colDate = New System.Windows.Forms.ColumnHeader()
        Me.imgStatus = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnStart, Me.btnPause, Me.btnRemove, Me.btnOpenFolder})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolStrip1.Size = New System.Drawing.Size(784, 25)
        Me.ToolStrip1.TabIndex = 0
        '
        'btnStart
        '
        Me.btnStart.Image = Global.LightMV.My.Resources.Resources.start
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(52, 22)
        Me.btnStart.Text = "开始"
        '
        'btnPause
        '
        Me.btnPause.Image = Global.LightMV.My.Resources.Resources.stopdownload
        Me.btnPause.Name = "btnPause"
        Me.btnPause.Size = New System.Drawing.Size(52, 22)
        Me.btnPause.Text = "暂停"
        '
        'btnRemove
        '
        Me.btnRemove.Image = Global.LightMV.My.Resources.Resources.delete
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(52, 22)
        Me.btnRemove.Text = "删除"
        '
        'btnOpenFolder
        '
        Me.btnOpenFolder.Image = Global.LightMV.My.Resources.Resources.open
        Me.btnOpenFolder.Name = "btnOpenFolder"
        Me.btnOpenFolder.Size = New System.Drawing.Size(88, 22)
        Me.btnOpenFolder.Text = "打开文件夹"
        '
        'lvDownload
        '
        Me.lvDownload.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colId, Me.colTitle, Me.colSize, Me.colProgress, Me.colDate})
        Me.lvDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvDownload.FullRowSelect = True
        Me.lvDownload.HideSelection = False
        Me.lvDownload.Location = New System.Drawing.Point(0, 25)
        Me.lvDownload.Name = "lvDownload"
        Me.lvDownload.Size = New System.Drawing.Size(784, 336)
        Me.lvDownload.StateImageList = Me.imgStatus
        Me.lvDownload.TabIndex = 1
        Me.lvDownload.UseCompatibleStateImageBehavior = False
        Me.lvDownload.View = System.Windows.Forms.View.Details
        '
        'colId
        '
        Me.colId.Text = "ID"
        Me.colId.Width = 100
        '
        'colTitle
        '
        Me.colTitle.Text = "文件名"
        Me.colTitle.Width = 320
        '
        'colSize
        '
        Me.colSize.Text = "大小"
        Me.colSize.Width = 100
        '
        'colProgress
        '
        Me.colProgress.Text = "进度"
        Me.colProgress.Width = 80
        '
        'colDate
        '
        Me.colDate.Text = "Date"
        Me.colDate.Width = 150
        '
        'imgStatus
        '
        Me.imgStatus.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgStatus.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgStatus.TransparentColor = System.Drawing.Color.Transparent
        '
        'frmDownloadManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(784, 361)
        Me.Controls.Add(Me.lvDownload)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmDownloadManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "下载列表"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents btnStart As ToolStripButton
    Friend WithEvents btnPause As ToolStripButton
    Friend WithEvents btnRemove As ToolStripButton
    Friend WithEvents btnOpenFolder As ToolStripButton
    Friend WithEvents lvDownload As DownloadListview
    Friend WithEvents colId As ColumnHeader
    Friend WithEvents colTitle As ColumnHeader
    Friend WithEvents colSize As ColumnHeader
    Friend WithEvents colProgress As ColumnHeader
    Friend WithEvents colDate As ColumnHeader
    Friend WithEvents imgStatus As ImageList
End Class
