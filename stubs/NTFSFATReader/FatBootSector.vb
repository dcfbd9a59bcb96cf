' Stand-in for the NTFSFATReader disk reader library: the parameters of a FAT boot sector, from
' which Partition finds a FAT volume and FileSystem reads it.
Namespace NTFSFATReader
Friend Class FatBootSector
    Public BytesPerSector As Integer
    Public SectorsPerCluster As Integer
    Public ReservedSectors As Integer
    Public FatCount As Integer
    Public RootEntryCount As Integer
    Public TotalSectors As Long
    Public FatSectors As Long
    ''' <summary>The root folder's first cluster on FAT32; 0 on FAT12 and FAT16.</summary>
    Public RootCluster As UInteger
    Public FirstDataSector As Long
    Public ClusterCount As Long
    Public FileSystem As String
    Public VolumeLabel As String

    ''' <summary>
    ''' Nothing when the sector is not a FAT boot sector.
    ''' </summary>
    Public Shared Function Read(ByVal sector() As Byte) As FatBootSector
        If sector(510) <> &H55 OrElse sector(511) <> &HAA OrElse (sector(0) <> &HEB AndAlso sector(0) <> &HE9) Then
            Return Nothing
        End If
        Dim boot As New FatBootSector With {
            .BytesPerSector = BitConverter.ToUInt16(sector, 11),
            .SectorsPerCluster = sector(13),
            .ReservedSectors = BitConverter.ToUInt16(sector, 14),
            .FatCount = sector(16),
            .RootEntryCount = BitConverter.ToUInt16(sector, 17),
            .TotalSectors = BitConverter.ToUInt16(sector, 19),
            .FatSectors = BitConverter.ToUInt16(sector, 22)}
        If boot.TotalSectors = 0 Then
            boot.TotalSectors = BitConverter.ToUInt32(sector, 32)
        End If
        ' FAT32 keeps its FAT size, root cluster and label further on.
        Dim labelOffset As Integer = 43
        If boot.FatSectors = 0 Then
            boot.FatSectors = BitConverter.ToUInt32(sector, 36)
            boot.RootCluster = BitConverter.ToUInt32(sector, 44)
            labelOffset = 71
        End If
        If boot.BytesPerSector = 0 OrElse boot.BytesPerSector Mod 512 <> 0 OrElse boot.SectorsPerCluster = 0 OrElse
            (boot.SectorsPerCluster And (boot.SectorsPerCluster - 1)) <> 0 OrElse boot.ReservedSectors = 0 OrElse
            boot.FatCount = 0 OrElse boot.FatSectors = 0 Then
            Return Nothing
        End If
        Dim rootSectors As Long = (boot.RootEntryCount * 32 + boot.BytesPerSector - 1) \ boot.BytesPerSector
        boot.FirstDataSector = boot.ReservedSectors + boot.FatCount * boot.FatSectors + rootSectors
        boot.ClusterCount = (boot.TotalSectors - boot.FirstDataSector) \ boot.SectorsPerCluster
        If boot.ClusterCount < 1 Then
            Return Nothing
        End If
        ' The FAT type follows from the cluster count alone.
        If boot.ClusterCount < 4085 Then
            boot.FileSystem = "FAT12"
        ElseIf boot.ClusterCount < 65525 Then
            boot.FileSystem = "FAT16"
        Else
            boot.FileSystem = "FAT32"
        End If
        boot.VolumeLabel = Text.Encoding.ASCII.GetString(sector, labelOffset, 11).Trim(" "c, ChrW(0))
        Return boot
    End Function
End Class
End Namespace
