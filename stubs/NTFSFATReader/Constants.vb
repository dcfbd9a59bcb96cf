' Stand-in for the NTFSFATReader disk reader library: how the reader's callers report an error.
Namespace NTFSFATReader
Public Class Constants
    ''' <summary>
    ''' Reports the exception on standard error and returns, so that the caller goes on.
    ''' </summary>
    Public Shared Sub ShowException(ByVal ex As Exception)
        Console.Error.WriteLine(ex.ToString())
    End Sub
End Class
End Namespace
