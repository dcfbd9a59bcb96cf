' Holds a partition name and an associated tree node; ToString returns the name for display.
Namespace FileUndelete.NTFSFAT.GUI
Public Class PartitionItem
    Public Name As String
    ''' <summary>
    ''' The constructor leaves this as Nothing; callers must assign it separately.
    ''' </summary>
    Public Node As System.Windows.Forms.TreeNode
    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
End Namespace
