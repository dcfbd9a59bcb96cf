' Stand-in for the NTFSFATReader disk reader library: the partitions of a disk image, from its MBR
' or, for partition recovery, from the FAT boot sectors found on it.
Namespace NTFSFATReader
Public Class Partition
    Public Class LogicalDrive
        Public DriveLetter As String
        Public VolumeLabel As String = ""
        Public FileSystem As String
        Public SectorCount As Long
        Friend DiskPath As String
        Friend StartSector As Long
    End Class

    Friend Const SectorSize As Integer = 512

    ''' <summary>
    ''' Every partition listed so far, keyed by disk and start sector, so that a partition keeps its
    ''' letter on every load.
    ''' </summary>
    Friend Shared ReadOnly Drives As New Dictionary(Of String, LogicalDrive)

    ''' <summary>
    ''' LogicalDrive items keyed by drive letter.
    ''' </summary>
    Public Partitions As New SortedList
    Dim isRecovery As Boolean
    Dim searchStart As Long
    Dim searchCount As Long

    Public Sub New(ByVal diskName As String, ByVal isPartitionRecovery As Boolean, ByVal startSector As Long, ByVal sectorCount As Long)
        isRecovery = isPartitionRecovery
        searchStart = startSector
        searchCount = sectorCount
    End Sub

    Public Shared Function LBA2PartitionSize(ByVal sectors As Long) As Long
        Return sectors * SectorSize
    End Function

    Friend Shared Function Read(ByVal image As Stream, ByVal offset As Long, ByVal length As Integer) As Byte()
        Dim data(length - 1) As Byte
        image.Position = offset
        Dim done As Integer = 0
        While done < length
            Dim n As Integer = image.Read(data, done, length - done)
            If n = 0 Then Exit While
            done += n
        End While
        Return data
    End Function

    Public Sub SetPartition(ByVal diskName As String)
        Dim disk As PhysicalDrive.DriveInfo = CType(PhysicalDrive.PhysicalDrives(diskName), PhysicalDrive.DriveInfo)
        Using image As New FileStream(disk.Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim first() As Byte = Read(image, 0, SectorSize)
            Dim boot As FatBootSector = FatBootSector.Read(first)
            If isRecovery Then
                ' The partition table is not trusted: each FAT boot sector found is a partition.
                Dim last As Long = image.Length \ SectorSize
                If searchCount > 0 Then
                    last = Math.Min(last, searchStart + searchCount)
                End If
                Dim sector As Long = searchStart
                While sector < last
                    boot = FatBootSector.Read(Read(image, sector * SectorSize, SectorSize))
                    If boot Is Nothing Then
                        sector += 1
                    Else
                        AddPartition(diskName, image, sector, boot.TotalSectors, 0)
                        sector += boot.TotalSectors
                    End If
                End While
            ElseIf boot IsNot Nothing Then
                AddPartition(diskName, image, 0, boot.TotalSectors, 0)
            Else
                For entry As Integer = 446 To 494 Step 16
                    Dim type As Byte = first(entry + 4)
                    If type <> 0 Then
                        AddPartition(diskName, image, BitConverter.ToUInt32(first, entry + 8), BitConverter.ToUInt32(first, entry + 12), type)
                    End If
                Next
            End If
        End Using
    End Sub

    Private Sub AddPartition(ByVal diskName As String, ByVal image As FileStream, ByVal start As Long, ByVal count As Long, ByVal type As Byte)
        Dim sector() As Byte = Read(image, start * SectorSize, SectorSize)
        Dim boot As FatBootSector = FatBootSector.Read(sector)
        Dim drive As New LogicalDrive With {.DiskPath = image.Name, .StartSector = start, .SectorCount = count}
        If boot IsNot Nothing Then
            drive.FileSystem = boot.FileSystem
            drive.VolumeLabel = boot.VolumeLabel
        Else
            ' Other volumes are named by the system name in their boot sector, such as "NTFS".
            drive.FileSystem = Text.Encoding.ASCII.GetString(sector, 3, 8).Trim(" "c, ChrW(0))
            If drive.FileSystem = "" Then
                drive.FileSystem = "Type " & type.ToString("X2")
            End If
        End If
        Dim key As String = diskName & "|" & start
        If Drives.ContainsKey(key) Then
            drive.DriveLetter = Drives(key).DriveLetter
        Else
            drive.DriveLetter = ChrW(AscW("C"c) + Drives.Count) & ":"
        End If
        Drives(key) = drive
        Partitions(drive.DriveLetter) = drive
    End Sub
End Class
End Namespace
