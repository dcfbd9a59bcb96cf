' Pairs a file-system entry found by a scan with the directory path it was found under.
Imports NTFSFATReader.FileSystem

Namespace FileUndelete
Public Class ScannedFileItem
	Public ReadOnly Entry As FileEntry
	Public ReadOnly DirectoryPath As String
	Public Sub New(ByVal entry As FileEntry, ByVal directoryPath As String)
		Me.Entry = entry
		Me.DirectoryPath = directoryPath
	End Sub
End Class
End Namespace
