' Lists the logical partitions on every physical disk that NTFSFATReader knows about, and fills
' the browser form's cmbPartitions with one labelled item for each partition whose file system is
' recognised. The constructor runs LoadDrives at once, so creating the object fills the list. Each
' label combines the drive letter, volume label, file system and a size that GetDriveSize formats
' through CalculateSize.
Namespace FileUndelete
Public Class DrivesLoader
    Dim driveName As String = ""
    Dim objBrowser As frmMain
    ''' <summary>
    ''' Key of the first physical disk seen. It is set once and kept across later LoadDrives calls.
    ''' </summary>
    Dim selected_disk_name As String = ""

#Disable Warning IDE0044 ' Add readonly modifier
    Dim strPhysicalDrive As String = ""
#Enable Warning IDE0044 ' Add readonly modifier
    Public totalSpace As Long = 0

    Public Sub New(browser As frmMain)
        objBrowser = browser
        LoadDrives()
    End Sub

    Private Sub DrivesTree_Load(ByVal sender As System.Object,
        ByVal e As System.EventArgs)
        LoadDrives()
    End Sub

    ''' <summary>
    ''' Picks the largest unit whose threshold the size reaches and divides by that factor. With
    ''' 1024-based factors, 1536 gives 1536/1024 = 1.5 and returns "1.5 KB", 5368709120 returns "5
    ''' GB", and 0 falls in the byte branch and returns "0 Byte(s)". The "#.##" pattern drops
    ''' trailing zeros, so 2048 prints "2 KB".
    ''' </summary>
    Public Shared Function CalculateSize(ByVal size As Long, ByVal KBSize As Double, ByVal MBSize As Double, ByVal GBSize As Double) As String
        Dim actual_size As Double = 0.0
        Dim str_size As String = "K" + "B"

        If size < CLng(KBSize) Then
            actual_size = size
            str_size = "B" + "yte(s)"
        ElseIf size >= CLng(KBSize) AndAlso size < CLng(MBSize) Then
            actual_size = size / KBSize
            str_size = "K" + "B"
        Else
            If size >= MBSize AndAlso size < GBSize Then
                actual_size = size / MBSize
                str_size = "M" + "B"
            Else
                actual_size = size / GBSize
                str_size = "G" + "B"
            End If
        End If

        ' Zero is handled on its own because the "#.##" pattern renders 0 as an empty string.
        Return If(actual_size = 0.0, "0", actual_size.ToString("#.##")) + " " + str_size
    End Function


    ''' <summary>
    ''' Binary units: 1024, 1048576 and 1073741824 bytes for KB, MB and GB.
    ''' </summary>
    Public Shared Function GetDriveSize(ByVal size As Long) As String
        Dim kb_factor As Double = 2 ^ 10 '1024
        Dim mb_factor As Double = 1024D * 2 ^ 10
        Dim gb_factor As Double = 1024D * 1024D * 2 ^ 10

        Return CalculateSize(size, kb_factor, mb_factor, gb_factor)
    End Function

    ''' <summary>
    ''' Items are appended to cmbPartitions without clearing it, so a second call after construction
    ''' adds another full set. Items are added only after every disk has been scanned.
    ''' </summary>
    Public Sub LoadDrives()
        Try
            Dim objDrives() As IO.DriveInfo = IO.DriveInfo.GetDrives()

            Dim list As New List(Of Module_Config.PartitionItem)
            For x As Integer = 0 To NTFSFATReader.PhysicalDrive.PhysicalDrives.Count - 1
                Dim name = NTFSFATReader.PhysicalDrive.PhysicalDrives.GetKey(x)
                Dim strDiskName = name.ToString()
                Dim dFasciName As NTFSFATReader.PhysicalDrive.DriveInfo = NTFSFATReader.PhysicalDrive.PhysicalDrives.Item(name)
                If selected_disk_name = "" Then
                    selected_disk_name = strDiskName
                End If
                ' A failure on one disk is reported and the loop moves to the next disk. A failure
                ' in the key lookup above this point escapes to the outer handler, and then no
                ' items are added at all.
                Try

                    ' Create a tree node for each drive.
                    Dim nodDisplay As New TreeNode(NTFSFATReader.PhysicalDrive.GetDiskDisplayString(dFasciName))
                    nodDisplay.Name = strDiskName

                    'Searching any partition present on the harddisk

                    Dim driveletter As String = ""
                    ' Builds the partition set for this disk, passing the browser's
                    ' isPartitionRecovery flag and zero for both Long arguments.
                    Dim d As New NTFSFATReader.Partition(strDiskName, objBrowser.isPartitionRecovery, 0L, 0L)
                    d.SetPartition(strDiskName)

                    For i As Integer = 0 To d.Partitions.Count - 1
                        ' Each partition has its own handler, so one unreadable partition does not
                        ' hide the others.
                        Try
                            Dim ldrv = CType(d.Partitions.Item(d.Partitions.GetKey(i)), NTFSFATReader.Partition.LogicalDrive)
                            driveletter = ldrv.DriveLetter + ":"

                            ' Partitions with an unrecognised file system get no item.
                            If Not NTFSFATReader.FileSystem.IsValidFileSystem(ldrv.FileSystem) Then
                                Continue For
                            End If

                            Dim size As String = GetDriveSize(NTFSFATReader.Partition.LBA2PartitionSize(ldrv.SectorCount))
                            ' Example label: "C:Data [NTFS 1.5 GB]".
                            Dim nodDrive As New TreeNode(driveletter + ldrv.VolumeLabel + " [" + ldrv.FileSystem + " " + size + "]")
                            nodDrive.Name = ldrv.DriveLetter
                            ' IndexOf is non-zero both when "Hard Disk 0" appears later in the
                            ' name and when it is absent (-1). So driveName and strPhysicalDrive
                            ' take the first valid partition on any other disk and are never
                            ' overwritten.
                            If strDiskName.IndexOf("Hard Disk 0") <> 0 Then
                                If driveName = "" Then
                                    driveName = ldrv.DriveLetter.Trim()
                                End If
                                If strPhysicalDrive = "" Then
                                    strPhysicalDrive = strDiskName
                                End If
                            End If

                            list.Add(New Module_Config.PartitionItem(nodDrive.Text) With {
                                .node = nodDrive
                            })
                        Catch ex As Exception
                            NTFSFATReader.Constants.ShowException(ex)
                        End Try
                    Next
                Catch ex As Exception
                    NTFSFATReader.Constants.ShowException(ex)
                End Try
            Next

            For q As Integer = 0 To list.Count - 1
                objBrowser.cmbPartitions.Items.Add(CType(list.Item(q), Module_Config.PartitionItem))
            Next
        Catch ex As Exception
            NTFSFATReader.Constants.ShowException(ex)
        End Try
    End Sub
End Class
End Namespace
