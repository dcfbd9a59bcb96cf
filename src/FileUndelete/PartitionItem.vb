' Pairs a display label with its TreeNode, so a combo box shows the label through ToString.
Namespace FileUndelete
Public Class PartitionItem
    Public Name As String
    Public Node As System.Windows.Forms.TreeNode
    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
End Namespace
