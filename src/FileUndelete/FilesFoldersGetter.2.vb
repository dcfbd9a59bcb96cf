' Thin wrapper that forwards directory listings for a parent id straight to the entry manager of
' the file system it was given.
Namespace FileUndelete
Public Class FilesFoldersGetter
    Dim obj_fs As NTFSFATReader.FileSystem

    Sub New(ByVal fs As NTFSFATReader.FileSystem)
        obj_fs = fs
    End Sub

    Public Function GetFilesnFolders(ByVal Parent As UInteger, ByVal bln_valid_directory As Boolean) As ArrayList
        Return obj_fs.objFEM.GetFilesnFolders(Parent, bln_valid_directory)
    End Function
End Class
End Namespace
