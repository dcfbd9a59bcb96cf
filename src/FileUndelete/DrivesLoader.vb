' Builds the partition list for the main form. For every physical drive known to NTFSFATReader, it
' reads the logical partitions and keeps those with a recognised file system. Each kept partition
' becomes one labelled entry in the form's cmbPartitions combo box. Entries are gathered into a
' temporary list first and are added to the combo box only after all drives have been read.
' GetDriveSize and CalculateSize turn a byte count into the readable size shown in each label.
Imports System.IO
Imports W7MPCL.IconManager
Imports NTFSFATReader

Namespace FileUndelete
Public Class DrivesLoader
    ''' <summary>
    ''' Holds the first drive letter found on a device whose key does not start with "LOGICAL".
    ''' Later calls keep it, because it is set only while it is still empty.
    ''' </summary>
    Dim SelectedDriveLetter As String = ""
    Dim frmMain As frmMain
    Dim SelectedDiskName As String = ""
    Dim PhysicalDriveName As String = ""
    Public TotalSpace As Long = 0
#Region " Constructors "
    ''' <summary>
    ''' Loading runs inside the constructor, so the form's IsPartitionRecovery flag and
    ''' cmbPartitions must already be usable when this object is created.
    ''' </summary>
    Public Sub New(ByVal browser As FileUndelete.frmMain)
        frmMain = browser
        LoadDrives()
    End Sub
#End Region

    ''' <summary>
    ''' Picks the largest unit not larger than the size and formats the result to at most two
    ''' decimals. For example, 1536 bytes with KBSize 1024 gives 1.5 and "1.5 KB", while 500 gives
    ''' "500 Bytes".
    ''' </summary>
    Public Shared Function CalculateSize(ByVal size As Long, ByVal KBSize As Double, ByVal MBSize As Double, ByVal GBSize As Double) As String
        Dim RetSize As Double = 0
        Dim suffix As String = " byte(s)"

        If size < CLng(KBSize) Then
            RetSize = size
            suffix = "Bytes"
        ElseIf size >= CLng(KBSize) AndAlso size < CLng(MBSize) Then
            RetSize = size / KBSize
            suffix = "KB"
        ElseIf size >= MBSize AndAlso size < GBSize Then
            RetSize = size / MBSize
            suffix = "MB"
        Else
            RetSize = size / GBSize
            suffix = "GB"
        End If

        Dim str As String
        ' The "#.##" pattern writes nothing for zero, so zero is written out as "0" explicitly.
        If RetSize = 0 Then
            str = CStr(0)
        Else
            str = RetSize.ToString("#.##")
        End If

        Return str & " " & suffix

    End Function

    Private Sub timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LoadDrives()
    End Sub

    ''' <summary>
    ''' Uses binary units, so 1 GB here is 1073741824 bytes.
    ''' </summary>
    Public Shared Function GetDriveSize(ByVal size As Long) As String
        Dim KBSize As Double = 1024
        Dim MBSize As Double = KBSize * KBSize
        Dim GBSize As Double = MBSize * KBSize
        Return CalculateSize(size, KBSize, MBSize, GBSize)
    End Function

    ''' <summary>
    ''' Each device and each partition has its own Try. An error is reported through ShowException
    ''' and the loop moves on to the next item instead of aborting the whole list. Items are
    ''' appended to the combo box, and nothing here removes entries added earlier.
    ''' </summary>
    Public Sub LoadDrives()
        Try
            Dim drivesSources() As IO.DriveInfo = IO.DriveInfo.GetDrives

            Dim tmpPartitionList As New List(Of PartitionItem)

            For t As Integer = 0 To PhysicalDrive.PhysicalDrives.Count - 1
                Dim DeviceKey As Object = PhysicalDrive.PhysicalDrives.GetKey(t)
                Dim DeviceKeyName As String = DeviceKey.ToString
                Dim DeviceItem As NTFSFATReader.PhysicalDrive.DriveInfo
                DeviceItem = PhysicalDrive.PhysicalDrives.Item(DeviceKey)

                ' Only the first device key is kept. This field and the two set further below are
                ' filled once and then left alone on later calls.
                If SelectedDiskName = "" Then
                    SelectedDiskName = DeviceKeyName
                End If
                Try
                    Dim DeviceNode As New TreeNode(PhysicalDrive.GetDiskDisplayString(DeviceItem))
                    DeviceNode.Name = DeviceKeyName

                    Dim DriveLetter As String = ""
                    Dim dl As New NTFSFATReader.Partition(DeviceKeyName, frmMain.IsPartitionRecovery, 0, 0)

                    dl.SetPartition(DeviceKeyName)

                    For j As Integer = 0 To dl.Partitions.Count - 1
                        Try
                            Dim lg_Drive As Partition.LogicalDrive

                            lg_Drive = dl.Partitions.Item(dl.Partitions.GetKey(j))

                            DriveLetter = lg_Drive.DriveLetter & " "

                            ' Partitions whose file system is not recognised get no entry.
                            If NTFSFATReader.FileSystem.IsValidFileSystem(lg_Drive.FileSystem) = True Then
                                Dim PartitionSize As String
                                ' The sector count is turned into a byte size by
                                ' Partition.LBA2PartitionSize before formatting. The label is the
                                ' drive letter and volume label, then the file system and size in
                                ' brackets.
                                PartitionSize = DrivesLoader.GetDriveSize(Partition.LBA2PartitionSize(lg_Drive.SectorCount))
                                Dim pnode As New TreeNode(DriveLetter & lg_Drive.VolumeLabel & " [" & lg_Drive.FileSystem & ", " & PartitionSize & "]")
                                pnode.Name = lg_Drive.DriveLetter
                                ' IndexOf(...) <> 0 holds for keys that do not start with
                                ' "LOGICAL", so only those keys can supply the default drive
                                ' letter and physical drive name.
                                If DeviceKeyName.IndexOf("LOGICAL") <> 0 Then
                                    If SelectedDriveLetter = "" Then
                                        SelectedDriveLetter = lg_Drive.DriveLetter.Trim
                                    End If
                                    If PhysicalDriveName = "" Then
                                        PhysicalDriveName = DeviceKeyName
                                    End If
                                End If
                                ' The combo box shows pnode.Text through PartitionItem.ToString,
                                ' while the node itself is carried along in Node.
                                Dim pli As New PartitionItem(pnode.Text)

                                pli.Node = pnode
                                tmpPartitionList.Add(pli)
                            End If
                        Catch ex As Exception
                            NTFSFATReader.Constants.ShowException(ex)
                        End Try
                    Next

                Catch ex As Exception
                    NTFSFATReader.Constants.ShowException(ex)
                End Try
            Next
            For k As Integer = 0 To tmpPartitionList.Count - 1
                frmMain.cmbPartitions.Items.Add(tmpPartitionList.Item(k))
            Next
        Catch ex As Exception
            NTFSFATReader.Constants.ShowException(ex)
        End Try
    End Sub
End Class
End Namespace
