' Root scope node whose only addition is its display name, set in the InitNode hook that
' MyBaseNode.Initialize calls.
Imports Ironring.Management.MMC
Imports System
Imports System.Runtime.InteropServices

<Guid("B7D5AFF2-6C68-451e-BB4C-77003B324905")> Public Class RootNode
    Inherits MyBaseNode
    Public Sub New(ByVal snapin As SnapinBase)
        MyBase.New(snapin)
    End Sub

    Protected Overloads Overrides Sub InitNode()
        Me.DisplayName = "Sample Root Node"
    End Sub

End Class
