' Stand-in for the WMPCL library: the catalogue of common file extensions by category.
Namespace WMPCL
Public Class FileDirectoryInfo
    Public Shared arrPictureExtension() As String = {".jpg", ".jpeg", ".png", ".gif", ".bmp", ".tif", ".tiff", ".ico", ".psd"}
    Public Shared arrAudioExtension() As String = {".mp3", ".wav", ".wma", ".ogg", ".flac", ".aac", ".m4a", ".mid"}
    Public Shared arrVideoExtension() As String = {".avi", ".mp4", ".mkv", ".mov", ".wmv", ".mpg", ".mpeg", ".flv", ".3gp"}
    Public Shared arrDocumentExtension() As String = {".doc", ".docx", ".xls", ".xlsx", ".ppt", ".pptx", ".pdf", ".txt", ".rtf", ".odt"}
    Public Shared arrCompressedExtension() As String = {".zip", ".rar", ".7z", ".gz", ".tar", ".cab", ".arj", ".bz2"}
End Class
End Namespace
