' Fills the partition list when the form loads and again whenever partition recovery is toggled,
' then scans the selected partition when the scan button is clicked. The scan builds a FileSystem
' for the partition's drive letter with the chosen scan type and passes it to a FilesPopulator
' under a fresh root node. It then lists each collected file whose extension passes the predicate
' built from the six type check boxes. Each row keeps a ScannedFileItem in its Tag, so the entry
' and its folder can be read back from the row later.
Imports NTFSFATReader

Namespace FileUndelete
''' <summary>
''' Lists the partitions, scans the selected one and lists the files found of the checked types.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Read by DrivesLoader: whether the disks are searched for lost partitions.
    ''' </summary>
    Public ReadOnly Property IsPartitionRecovery As Boolean
        Get
            Return chkPartitionRecovery.Checked
        End Get
    End Property

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        LoadPartitions()
    End Sub

    Private Sub chkPartitionRecovery_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPartitionRecovery.CheckedChanged
        ' DrivesLoader appends, so the list is cleared first.
        cmbPartitions.Items.Clear()
        LoadPartitions()
    End Sub

    Private Sub LoadPartitions()
        Dim loader As New DrivesLoader(Me)
        If cmbPartitions.Items.Count > 0 Then
            ' Selecting the first entry gives the scan button a partition to use; with an empty
            ' list the index stays unset and a scan reports that no partition is selected.
            cmbPartitions.SelectedIndex = 0
        End If
    End Sub

    Private Sub btnScan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnScan.Click
        Dim selected As PartitionItem = CType(cmbPartitions.SelectedItem, PartitionItem)
        If selected Is Nothing Then
            lblStatus.Text = "No partition is selected."
            Return
        End If
        Dim scanType As FileSystem.ScanTypes = FileSystem.ScanTypes.DeletedFiles_RegularScanForCorruptedFileSystem
        If rbFormattedDrive.Checked Then
            scanType = FileSystem.ScanTypes.FormattedDriveScan
        End If
        ' The node's name holds the raw drive letter.
        Dim letter As String = selected.Node.Name
        Dim fs As New FileSystem(letter, scanType)
        Dim rootNode As New TreeNode(letter)
        rootNode.Name = letter
        Dim populator As New FilesPopulator(fs, rootNode, True, Me)

        Dim predicate As UndeleteFileTypeScan.ScanPredicate = UndeleteFileTypeScan.ScanPredicate.Create(chkPicture.Checked, chkAudio.Checked, chkVideo.Checked, chkDocument.Checked, chkCompressed.Checked, chkOther.Checked)
        lvFiles.Items.Clear()
        For Each entry As FileSystem.FileEntry In populator.Files
            ' The filter takes the extension from the entry's name; with only picture and other
            ' checked, _HOTO.JPG passes as a picture and _ATA.BIN as other.
            If predicate.ShouldInclude(UndeleteFileTypeScan.NormalizeExtensionFromFileName(entry.Name)) Then
                Dim row As New ListViewItem(New String() {entry.Name, entry.path, DrivesLoader.GetDriveSize(entry.Length)})
                row.Tag = New ScannedFileItem(entry, entry.path)
                lvFiles.Items.Add(row)
            End If
        Next

        lblStatus.Text = lvFiles.Items.Count & " file(s) listed."
        ' Only the regular scan adds the identified totals, so a formatted drive scan shows just
        ' the listed count, as in "3 file(s) listed.".
        If scanType = FileSystem.ScanTypes.DeletedFiles_RegularScanForCorruptedFileSystem Then
            lblStatus.Text &= " Identified: " & fs.FilesCountIdentified & " file(s), " & fs.FoldersCountIdentified & " folder(s), " & DrivesLoader.GetDriveSize(fs.DataSizeIdentified) & "."
        End If
    End Sub
End Class
End Namespace
