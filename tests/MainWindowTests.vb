' Drives a real frmMain through its controls against the prepared disk images and checks the
' partition list, the listed rows and the status text. Each test gets a new window, and Show
' raises Load, so the partitions are already listed when the test body runs. The helpers strip the
' drive letter from partition names and folders, since the letter depends on the order in which
' partitions were loaded.
Imports FileUndelete

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs what the main window offers on the disk images that make-images.sh made.
''' </summary>
Public Class MainWindowTests
    Implements IDisposable

    ReadOnly window As New frmMain

    Public Sub New()
        window.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        window.Dispose()
    End Sub

    ''' <summary>The partition list without the drive letters, which follow the order of loading.</summary>
    Private Function Partitions() As String()
        ' Substring(3) drops the two-character drive prefix and the space before the label.
        Return window.cmbPartitions.Items.Cast(Of PartitionItem)().Select(Function(p) p.Name.Substring(3)).ToArray()
    End Function

    ''' <summary>Name, folder (without the drive letter) and size of each row.</summary>
    Private Function ScanRows(ByVal label As String) As String()
        ' Matching " LABEL [" keeps one label from matching part of another partition's name.
        window.cmbPartitions.SelectedItem = window.cmbPartitions.Items.Cast(Of PartitionItem)().First(Function(p) p.Name.Contains(" " & label & " ["))
        window.btnScan.PerformClick()
        ' Substring(2) cuts the drive prefix from the folder column, so a file in the root leaves
        ' an empty folder and two spaces, as in "_HOTO.JPG  2.93 KB".
        Return window.lvFiles.Items.Cast(Of ListViewItem)().Select(Function(r) r.Text & " " & r.SubItems(1).Text.Substring(2) & " " & r.SubItems(2).Text).ToArray()
    End Function

    <Fact>
    Public Sub StartOpensTheMainWindow()
        Using program As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(frmMain).Assembly.Location & """") With {.UseShellExecute = False})
            ' WaitForExit returning False after five seconds means the program was still running,
            ' that is, the window stayed open.
            Assert.False(program.WaitForExit(5000))
            program.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub PartitionListShowsFatPartitionsOnly()
        ' The NTFS partition and the one whose table entry was wiped get no entry.
        Assert.Equal({"MAIN16 [FAT16, 16 MB]", "DISK32 [FAT32, 34 MB]", "FORMATTED [FAT16, 8 MB]", "LOOP [FAT12, 2 MB]"}, Partitions())
        Assert.Equal(0, window.cmbPartitions.SelectedIndex)
    End Sub

    <Fact>
    Public Sub PartitionRecoveryListsTheWipedPartition()
        ' Setting Checked raises CheckedChanged, which clears the list and loads it again with
        ' recovery on.
        window.chkPartitionRecovery.Checked = True
        Assert.Equal({"MAIN16 [FAT16, 16 MB]", "DISK32 [FAT32, 34 MB]", "FORMATTED [FAT16, 8 MB]", "LOST [FAT12, 2 MB]", "LOOP [FAT12, 2 MB]"}, Partitions())
        ' The 5000-byte file shows as 4.88 KB: 5000 / 1024 = 4.8828, rounded to two places.
        Assert.Equal({"_EPORT.DOC  4.88 KB"}, ScanRows("LOST"))
    End Sub

    <Fact>
    Public Sub DeletedFilesScanListsDeletedFilesWithFoldersAndSizes()
        ' The deleted EMPTY.TXT has no data and is not listed; OLD is a deleted folder.
        Assert.Equal({"_LD.ZIP \DOCS\_LD 4 KB", "_EPORT.DOC \DOCS 4.88 KB", "_HOTO.JPG  2.93 KB", "_ONG.MP3  1.5 KB", "_ATA.BIN  2 KB"}, ScanRows("MAIN16"))
        ' The identified totals come from the FileSystem rather than the filtered rows, so they
        ' can be higher than the listed count.
        Assert.Equal("5 file(s) listed. Identified: 6 file(s), 8 folder(s), 15.31 KB.", window.lblStatus.Text)
        Dim item As ScannedFileItem = CType(window.lvFiles.Items(1).Tag, ScannedFileItem)
        Assert.Equal(5000, item.Entry.Length)
        Assert.EndsWith(":\DOCS", item.DirectoryPath)
        Assert.Equal({"_ONG.MP3 \MEDIA 1.5 KB"}, ScanRows("DISK32"))
    End Sub

    <Fact>
    Public Sub FormattedDriveScanListsFilesLeftInFolders()
        window.rbFormattedDrive.Checked = True
        Assert.Equal({"KEEP.PNG \FOLDER2\SUB 100 Bytes", "PHOTO.JPG \FOLDER2 2.93 KB", "SONG.MP3 \FOLDER4 1.5 KB"}, ScanRows("FORMATTED"))
        Assert.Equal("3 file(s) listed.", window.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub FileTypeFilterListsOnlyCheckedTypes()
        ' With only picture and other left checked, the JPG stays and the BIN passes as an
        ' uncatalogued extension.
        window.chkAudio.Checked = False
        window.chkVideo.Checked = False
        window.chkDocument.Checked = False
        window.chkCompressed.Checked = False
        Assert.Equal({"_HOTO.JPG  2.93 KB", "_ATA.BIN  2 KB"}, ScanRows("MAIN16"))
        window.chkPicture.Checked = False
        window.chkOther.Checked = False
        Assert.Empty(ScanRows("MAIN16"))
    End Sub

    <Fact>
    Public Sub ScanWithoutPartitionScansNothing()
        ' With the items cleared, SelectedItem is Nothing, so the scan stops before it touches the
        ' file list.
        window.cmbPartitions.Items.Clear()
        window.btnScan.PerformClick()
        Assert.Equal("No partition is selected.", window.lblStatus.Text)
        Assert.Empty(window.lvFiles.Items)
    End Sub

    <Fact>
    Public Sub FolderPointingBackToAnAncestorIsWalkedOnce()
        ' DIRA\DIRB\LOOP points back at DIRA.
        Assert.Equal({"_OTES.TXT \DIRA 700 Bytes"}, ScanRows("LOOP"))
    End Sub
End Class
