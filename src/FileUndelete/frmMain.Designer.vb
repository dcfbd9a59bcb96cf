Namespace FileUndelete
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmbPartitions = New System.Windows.Forms.ComboBox()
        Me.chkPartitionRecovery = New System.Windows.Forms.CheckBox()
        Me.rbDeletedFiles = New System.Windows.Forms.RadioButton()
        Me.rbFormattedDrive = New System.Windows.Forms.RadioButton()
        Me.btnScan = New System.Windows.Forms.Button()
        Me.chkPicture = New System.Windows.Forms.CheckBox()
        Me.chkAudio = New System.Windows.Forms.CheckBox()
        Me.chkVideo = New System.Windows.Forms.CheckBox()
        Me.chkDocument = New System.Windows.Forms.CheckBox()
        Me.chkCompressed = New System.Windows.Forms.CheckBox()
        Me.chkOther = New System.Windows.Forms.CheckBox()
        Me.lvFiles = New System.Windows.Forms.ListView()
        Me.colName = New System.Windows.Forms.ColumnHeader()
        Me.colFolder = New System.Windows.Forms.ColumnHeader()
        Me.colSize = New System.Windows.Forms.ColumnHeader()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmbPartitions
        '
        Me.cmbPartitions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPartitions.Location = New System.Drawing.Point(12, 12)
        Me.cmbPartitions.Name = "cmbPartitions"
        Me.cmbPartitions.Size = New System.Drawing.Size(400, 21)
        '
        'chkPartitionRecovery
        '
        Me.chkPartitionRecovery.Location = New System.Drawing.Point(424, 12)
        Me.chkPartitionRecovery.Name = "chkPartitionRecovery"
        Me.chkPartitionRecovery.Size = New System.Drawing.Size(200, 21)
        Me.chkPartitionRecovery.Text = "Search for lost partitions"
        '
        'rbDeletedFiles
        '
        Me.rbDeletedFiles.Checked = True
        Me.rbDeletedFiles.Location = New System.Drawing.Point(12, 42)
        Me.rbDeletedFiles.Name = "rbDeletedFiles"
        Me.rbDeletedFiles.Size = New System.Drawing.Size(120, 21)
        Me.rbDeletedFiles.Text = "Deleted files"
        '
        'rbFormattedDrive
        '
        Me.rbFormattedDrive.Location = New System.Drawing.Point(140, 42)
        Me.rbFormattedDrive.Name = "rbFormattedDrive"
        Me.rbFormattedDrive.Size = New System.Drawing.Size(140, 21)
        Me.rbFormattedDrive.Text = "Formatted drive"
        '
        'btnScan
        '
        Me.btnScan.Location = New System.Drawing.Point(549, 40)
        Me.btnScan.Name = "btnScan"
        Me.btnScan.Size = New System.Drawing.Size(75, 25)
        Me.btnScan.Text = "Scan"
        '
        'chkPicture
        '
        Me.chkPicture.Checked = True
        Me.chkPicture.Location = New System.Drawing.Point(12, 72)
        Me.chkPicture.Name = "chkPicture"
        Me.chkPicture.Size = New System.Drawing.Size(95, 21)
        Me.chkPicture.Text = "Picture"
        '
        'chkAudio
        '
        Me.chkAudio.Checked = True
        Me.chkAudio.Location = New System.Drawing.Point(112, 72)
        Me.chkAudio.Name = "chkAudio"
        Me.chkAudio.Size = New System.Drawing.Size(95, 21)
        Me.chkAudio.Text = "Audio"
        '
        'chkVideo
        '
        Me.chkVideo.Checked = True
        Me.chkVideo.Location = New System.Drawing.Point(212, 72)
        Me.chkVideo.Name = "chkVideo"
        Me.chkVideo.Size = New System.Drawing.Size(95, 21)
        Me.chkVideo.Text = "Video"
        '
        'chkDocument
        '
        Me.chkDocument.Checked = True
        Me.chkDocument.Location = New System.Drawing.Point(312, 72)
        Me.chkDocument.Name = "chkDocument"
        Me.chkDocument.Size = New System.Drawing.Size(95, 21)
        Me.chkDocument.Text = "Document"
        '
        'chkCompressed
        '
        Me.chkCompressed.Checked = True
        Me.chkCompressed.Location = New System.Drawing.Point(412, 72)
        Me.chkCompressed.Name = "chkCompressed"
        Me.chkCompressed.Size = New System.Drawing.Size(105, 21)
        Me.chkCompressed.Text = "Compressed"
        '
        'chkOther
        '
        Me.chkOther.Checked = True
        Me.chkOther.Location = New System.Drawing.Point(522, 72)
        Me.chkOther.Name = "chkOther"
        Me.chkOther.Size = New System.Drawing.Size(95, 21)
        Me.chkOther.Text = "Other"
        '
        'lvFiles
        '
        Me.lvFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colFolder, Me.colSize})
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.Location = New System.Drawing.Point(12, 102)
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.Size = New System.Drawing.Size(612, 300)
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Name"
        Me.colName.Width = 200
        '
        'colFolder
        '
        Me.colFolder.Text = "Folder"
        Me.colFolder.Width = 280
        '
        'colSize
        '
        Me.colSize.Text = "Size"
        Me.colSize.Width = 100
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.Location = New System.Drawing.Point(12, 410)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(612, 21)
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(636, 440)
        Me.Controls.Add(Me.cmbPartitions)
        Me.Controls.Add(Me.chkPartitionRecovery)
        Me.Controls.Add(Me.rbDeletedFiles)
        Me.Controls.Add(Me.rbFormattedDrive)
        Me.Controls.Add(Me.btnScan)
        Me.Controls.Add(Me.chkPicture)
        Me.Controls.Add(Me.chkAudio)
        Me.Controls.Add(Me.chkVideo)
        Me.Controls.Add(Me.chkDocument)
        Me.Controls.Add(Me.chkCompressed)
        Me.Controls.Add(Me.chkOther)
        Me.Controls.Add(Me.lvFiles)
        Me.Controls.Add(Me.lblStatus)
        Me.Name = "frmMain"
        Me.Text = "FileUndelete"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmbPartitions As System.Windows.Forms.ComboBox
    Friend WithEvents chkPartitionRecovery As System.Windows.Forms.CheckBox
    Friend WithEvents rbDeletedFiles As System.Windows.Forms.RadioButton
    Friend WithEvents rbFormattedDrive As System.Windows.Forms.RadioButton
    Friend WithEvents btnScan As System.Windows.Forms.Button
    Friend WithEvents chkPicture As System.Windows.Forms.CheckBox
    Friend WithEvents chkAudio As System.Windows.Forms.CheckBox
    Friend WithEvents chkVideo As System.Windows.Forms.CheckBox
    Friend WithEvents chkDocument As System.Windows.Forms.CheckBox
    Friend WithEvents chkCompressed As System.Windows.Forms.CheckBox
    Friend WithEvents chkOther As System.Windows.Forms.CheckBox
    Friend WithEvents lvFiles As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFolder As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblStatus As System.Windows.Forms.Label
End Class
End Namespace
