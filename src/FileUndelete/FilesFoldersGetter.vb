' Forwards directory listing requests to the file system's objFEM and returns its ArrayList of
' entries for a parent id.
Imports NTFSFATReader

Namespace FileUndelete
Public Class FilesFoldersGetter
    Dim fileSystem As NTFSFATReader.FileSystem

    Public Sub New(ByVal fs As NTFSFATReader.FileSystem)
        fileSystem = fs
    End Sub

    Public Function GetFilesnFolders(ByVal Parent As UInteger, ByVal bln_valid_directory As Boolean) As ArrayList
        Return fileSystem.objFEM.GetFilesnFolders(Parent, bln_valid_directory)
    End Function
End Class

End Namespace
