' Stand-in for the NTFSFATReader disk reader library. A physical disk is a device and is not
' rebuilt: the disks are the image files (*.img) in the folder named by NTFSFATREADER_DISKS.
Namespace NTFSFATReader
Public Class PhysicalDrive
    Public Class DriveInfo
        Public Name As String
        Public Path As String
        Public Size As Long
    End Class

    ''' <summary>
    ''' "Hard Disk 0", "Hard Disk 1", ... for the images in name order.
    ''' </summary>
    Public Shared ReadOnly PhysicalDrives As SortedList = FindDrives()

    Private Shared Function FindDrives() As SortedList
        Dim drives As New SortedList
        Dim folder As String = Environment.GetEnvironmentVariable("NTFSFATREADER_DISKS")
        If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then
            Return drives
        End If
        Dim images() As String = Directory.GetFiles(folder, "*.img")
        Array.Sort(images, StringComparer.Ordinal)
        For i As Integer = 0 To images.Length - 1
            Dim info As New DriveInfo With {.Name = "Hard Disk " & i, .Path = images(i), .Size = New FileInfo(images(i)).Length}
            drives.Add(info.Name, info)
        Next
        Return drives
    End Function

    Public Shared Function GetDiskDisplayString(ByVal info As DriveInfo) As String
        Return info.Name & " (" & IO.Path.GetFileName(info.Path) & ", " & info.Size \ 1048576 & " MB)"
    End Function
End Class
End Namespace
