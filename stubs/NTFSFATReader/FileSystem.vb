' Stand-in for the NTFSFATReader disk reader library: reads the directory entries of a FAT12, FAT16
' or FAT32 volume, deleted ones included, from a disk image. NTFS volumes are not read.
Namespace NTFSFATReader
Public Class FileSystem
    Public Enum ScanTypes
        DeletedFiles_RegularScanForCorruptedFileSystem
        DeletedFilesThread
        FormattedDriveScan
    End Enum

    Public Structure FileEntry
        ''' <summary>The 8.3 name; a deleted entry has "_" for its lost first letter.</summary>
        Public Name As String
        ''' <summary>"Folder" for a folder, else the name's extension.</summary>
        Public Extension As String
        ''' <summary>The first cluster.</summary>
        Public FileId As UInteger
        Public Length As Long
        Public Deleted As Boolean
        Public path As String
    End Structure

    ''' <summary>
    ''' Hands out the folder listings that the file system read.
    ''' </summary>
    Public Class FileEntryManager
        Friend Listings As New Dictionary(Of UInteger, ArrayList)
        Public ProcessedEntries As Integer

        ''' <summary>
        ''' The entries listed in the folder; a folder that isn't valid lists nothing.
        ''' </summary>
        Public Function GetFilesnFolders(ByVal Parent As UInteger, ByVal bln_valid_directory As Boolean) As ArrayList
            Dim entries As ArrayList = Nothing
            If Not bln_valid_directory OrElse Not Listings.TryGetValue(Parent, entries) Then
                Return New ArrayList
            End If
            ProcessedEntries += entries.Count
            Return entries
        End Function
    End Class

    Public ReadOnly FileSystemScanAlgo As ScanTypes
    Public ReadOnly RootEntry As UInteger
    Public ReadOnly DirEntries As New ArrayList
    Public ReadOnly objFEM As New FileEntryManager
    Public FilesCountIdentified As Integer
    Public FoldersCountIdentified As Integer
    Public DataSizeIdentified As Long

    Dim image As FileStream
    Dim volumeOffset As Long
    Dim boot As FatBootSector
    Dim fat() As Byte

    ''' <summary>
    ''' Opens the partition listed under the drive letter and reads all its directory entries.
    ''' </summary>
    Public Sub New(ByVal driveLetter As String, ByVal scanType As ScanTypes)
        Dim drive As Partition.LogicalDrive = Partition.Drives.Values.First(Function(d) d.DriveLetter = driveLetter)
        FileSystemScanAlgo = scanType
        volumeOffset = drive.StartSector * Partition.SectorSize
        image = New FileStream(drive.DiskPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        boot = FatBootSector.Read(Partition.Read(image, volumeOffset, Partition.SectorSize))
        If boot Is Nothing Then
            Throw New NotSupportedException(drive.FileSystem & " volumes are not read.")
        End If
        fat = ReadSectors(boot.ReservedSectors, boot.FatSectors)
        RootEntry = boot.RootCluster
        If scanType = ScanTypes.FormattedDriveScan Then
            FindFolders()
        ElseIf boot.RootCluster = 0 Then
            ' FAT12 and FAT16 keep the root folder between the FATs and the data clusters.
            Dim rootStart As Long = boot.ReservedSectors + boot.FatCount * boot.FatSectors
            ReadFolder(RootEntry, ReadSectors(rootStart, boot.FirstDataSector - rootStart))
        Else
            ReadFolder(RootEntry, ReadChain(boot.RootCluster))
        End If
    End Sub

    Public Shared Function IsValidFileSystem(ByVal name As String) As Boolean
        Return name = "FAT12" OrElse name = "FAT16" OrElse name = "FAT32"
    End Function

    Public Function GetMaxEntriesCount() As Integer
        Return DirEntries.Count
    End Function

    ''' <summary>
    ''' Every entry is read before the walk.
    ''' </summary>
    Public Function IsDetailedScan() As Boolean
        Return True
    End Function

    Public Function GetFileAttributes(ByVal node As System.Windows.Forms.TreeNode) As FileEntry
        For Each entry As FileEntry In DirEntries
            If entry.Name = node.Name Then
                Return entry
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether the folder's first cluster starts with a "." entry that points at that cluster.
    ''' </summary>
    Public Function IsValidDirectory(ByVal entry As FileEntry) As Boolean
        Return IsDataCluster(entry.FileId) AndAlso StartsFolder(ReadCluster(entry.FileId), entry.FileId)
    End Function

    Private Shared Function StartsFolder(ByVal data() As Byte, ByVal cluster As UInteger) As Boolean
        Return Text.Encoding.ASCII.GetString(data, 0, 11) = ".          " AndAlso (data(11) And &H10) <> 0 AndAlso ClusterAt(data, 0) = cluster
    End Function

    Private Shared Function ClusterAt(ByVal data() As Byte, ByVal offset As Integer) As UInteger
        Return CUInt(BitConverter.ToUInt16(data, offset + 20)) << 16 Or BitConverter.ToUInt16(data, offset + 26)
    End Function

    Private Function IsDataCluster(ByVal cluster As UInteger) As Boolean
        Return cluster >= 2 AndAlso cluster < boot.ClusterCount + 2
    End Function

    Private Function ReadSectors(ByVal first As Long, ByVal count As Long) As Byte()
        Return Partition.Read(image, volumeOffset + first * boot.BytesPerSector, CInt(count * boot.BytesPerSector))
    End Function

    Private Function ReadCluster(ByVal cluster As UInteger) As Byte()
        Return ReadSectors(boot.FirstDataSector + (cluster - 2L) * boot.SectorsPerCluster, boot.SectorsPerCluster)
    End Function

    Private Function NextCluster(ByVal cluster As UInteger) As UInteger
        Select Case boot.FileSystem
            Case "FAT12"
                Dim pair As Integer = BitConverter.ToUInt16(fat, CInt(cluster + cluster \ 2))
                Return CUInt(If(cluster Mod 2 = 0, pair And &HFFF, pair >> 4))
            Case "FAT16"
                Return BitConverter.ToUInt16(fat, CInt(cluster * 2))
            Case Else
                Return BitConverter.ToUInt32(fat, CInt(cluster * 4)) And &HFFFFFFFUI
        End Select
    End Function

    ''' <summary>
    ''' The clusters of a chain in the FAT, up to its end mark (no data cluster has that number).
    ''' </summary>
    Private Function ReadChain(ByVal cluster As UInteger) As Byte()
        Dim data As New MemoryStream
        Dim count As Long = 0
        While IsDataCluster(cluster) AndAlso count < boot.ClusterCount
            Dim bytes() As Byte = ReadCluster(cluster)
            data.Write(bytes, 0, bytes.Length)
            cluster = NextCluster(cluster)
            count += 1
        End While
        Return data.ToArray()
    End Function

    ''' <summary>
    ''' The entries of a folder's listing, leaving out ".", "..", volume labels and long-name slots.
    ''' </summary>
    Private Shared Function ReadEntries(ByVal data() As Byte, ByVal deleted As Boolean) As ArrayList
        Dim entries As New ArrayList
        For offset As Integer = 0 To data.Length - 32 Step 32
            Dim first As Byte = data(offset)
            Dim attributes As Byte = data(offset + 11)
            If first = 0 Then
                Exit For
            End If
            If attributes = &HF OrElse (attributes And &H8) <> 0 OrElse first = AscW("."c) Then
                Continue For
            End If
            Dim name As String = Text.Encoding.ASCII.GetString(data, offset, 8).TrimEnd()
            Dim extension As String = Text.Encoding.ASCII.GetString(data, offset + 8, 3).TrimEnd()
            If first = &HE5 Then
                name = "_" & name.Substring(1)
            End If
            Dim entry As New FileEntry With {
                .Name = name & If(extension = "", "", "." & extension),
                .Extension = If((attributes And &H10) <> 0, "Folder", extension),
                .FileId = ClusterAt(data, offset),
                .Length = BitConverter.ToUInt32(data, offset + 28),
                .Deleted = deleted OrElse first = &HE5}
            entries.Add(entry)
        Next
        Return entries
    End Function

    ''' <summary>
    ''' Reads the folder tree through the FAT chains. A deleted folder's chain is freed, so its
    ''' listing is read from its first cluster.
    ''' </summary>
    Private Sub ReadFolder(ByVal id As UInteger, ByVal data() As Byte)
        Dim entries As ArrayList = ReadEntries(data, False)
        objFEM.Listings(id) = entries
        DirEntries.AddRange(entries)
        For Each entry As FileEntry In entries
            If entry.Extension = "Folder" AndAlso Not objFEM.Listings.ContainsKey(entry.FileId) AndAlso IsValidDirectory(entry) Then
                ReadFolder(entry.FileId, If(entry.Deleted, ReadCluster(entry.FileId), ReadChain(entry.FileId)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The root and the FAT of a quick-formatted volume are blank, so the data clusters are swept
    ''' for folders. Each folder whose ".." names no folder found is listed under the root.
    ''' </summary>
    Private Sub FindFolders()
        Dim parents As New Dictionary(Of UInteger, UInteger)
        For cluster As UInteger = 2 To CUInt(boot.ClusterCount + 1)
            Dim data() As Byte = ReadCluster(cluster)
            If StartsFolder(data, cluster) Then
                parents(cluster) = ClusterAt(data, 32)
                objFEM.Listings(cluster) = ReadEntries(data, True)
                DirEntries.AddRange(objFEM.Listings(cluster))
            End If
        Next
        Dim root As New ArrayList
        For Each folder As KeyValuePair(Of UInteger, UInteger) In parents
            If Not parents.ContainsKey(folder.Value) Then
                root.Add(New FileEntry With {.Name = "FOLDER" & folder.Key, .Extension = "Folder", .FileId = folder.Key, .Deleted = True})
            End If
        Next
        objFEM.Listings(RootEntry) = root
        DirEntries.AddRange(root)
    End Sub
End Class
End Namespace
