' Stand-in for the snap-in library Ironring.Management.MMC: only the members MMCVBNET uses.

Public Class SnapinBase
    Public Property RootNode As BaseNode
    ' Set by the console when it loads the snap-in.
    Public ResultViewConsole, ConsoleNameSpace As MMCConsole
    ' Resource names of the scope-pane images; "" is a blank slot.
    Public ReadOnly Images As New ImageList
    Public Function AddImage(ByVal name As String) As Integer
        Images.Add(name)
        Return Images.Count - 1
    End Function
End Class

Public Class ImageList
    Inherits List(Of String)
End Class

Public Class BaseNode
    Public Shared DefaultResultPaneImages As New ImageList
    Private Shared lastCookie As Integer
    Protected m_iCookie As Integer
    Protected m_guid As System.Guid
    Public ReadOnly Snapin As SnapinBase
    Public ParentNode As BaseNode
    Public ReadOnly Children As New List(Of BaseNode)
    Public DisplayName As String
    Public HScopeItem As Integer
    Public EditMode As Boolean
    Private ReadOnly verbs As New HashSet(Of (MMC_CONSOLE_VERB, MMC_BUTTON_STATE))
    Public Event OnQueryPropertiesEvent(ByVal sender As Object, ByVal args As NodeEventArgs)
    Public Event OnUserEvent(ByVal sender As Object, ByVal args As NodeEventArgs)
    Public Event OnDeleteEvent(ByVal sender As Object, ByVal args As NodeEventArgs)

    Public Sub New(ByVal snapin As SnapinBase, Optional ByVal parentNode As BaseNode = Nothing)
        Me.Snapin = snapin
        Me.ParentNode = parentNode
        lastCookie += 1
        m_iCookie = lastCookie
    End Sub
    Public Overridable Sub Initialize()
    End Sub
    Public Sub AddChild(ByVal node As BaseNode)
        Children.Add(node)
        node.ParentNode = Me
    End Sub
    ' Puts the node into the console's scope tree under parent, then initializes it.
    Public Sub Insert(ByVal parent As BaseNode)
        HScopeItem = Snapin.ConsoleNameSpace.InsertItem(Me, parent)
        Initialize()
    End Sub
    Public Sub Remove(ByVal childrenOnly As Boolean)
        For Each child In Children.ToArray()
            child.Remove(False)
        Next
        If childrenOnly Then Return
        ParentNode?.Children.Remove(Me)
        Snapin.ConsoleNameSpace.DeleteItem(HScopeItem)
    End Sub
    Public Overridable Function OnRename(ByVal newName As String) As Boolean
        Return False
    End Function
    Public Overridable Property Guid() As System.Guid
        Get
            Return m_guid
        End Get
        Set(ByVal Value As System.Guid)
            m_guid = Value
        End Set
    End Property
    Public Function GetVerbState(ByVal cmd As MMC_CONSOLE_VERB, ByVal state As MMC_BUTTON_STATE) As Boolean
        Return verbs.Contains((cmd, state))
    End Function
    Public Sub SetVerbState(ByVal cmd As MMC_CONSOLE_VERB, ByVal state As MMC_BUTTON_STATE, ByVal value As Boolean)
        If value Then verbs.Add((cmd, state)) Else verbs.Remove((cmd, state))
    End Sub
    ' Raised as a property page or a command of the snap-in would raise it.
    Public Sub RaiseUserEvent(ByVal val As Object)
        RaiseEvent OnUserEvent(Me, New NameValueArgs With {.Val = val})
    End Sub
    Friend Sub RaiseQueryProperties()
        RaiseEvent OnQueryPropertiesEvent(Me, New NodeEventArgs)
    End Sub
    Friend Sub RaiseDelete()
        RaiseEvent OnDeleteEvent(Me, New NodeEventArgs)
    End Sub
End Class

' A node whose result pane lists the rows of Table. An item's lParam is the cookie in the low
' 16 bits and the row's index in Table.Rows (its row ID) above them.
Public Class ReportNode
    Inherits BaseNode
    Public Table As New DataTable
    Public Sub New(ByVal snapin As SnapinBase, Optional ByVal parentNode As BaseNode = Nothing)
        MyBase.New(snapin, parentNode)
    End Sub
    Protected ReadOnly Property ResultData As MMCConsole
        Get
            Return Snapin.ResultViewConsole
        End Get
    End Property
    Public Function GetTableRowID(ByVal lParam As Integer) As Integer
        Return lParam >> 16
    End Function
    Public Sub InsertItem(ByVal row As DataRow, ByVal index As Integer)
        Table.Rows.InsertAt(row, index)
        ListItem(index)
    End Sub
    Friend Sub ListItems()
        For i = 0 To Table.Rows.Count - 1
            If Table.Rows(i).RowState <> DataRowState.Deleted Then ListItem(i)
        Next
    End Sub
    Private Sub ListItem(ByVal index As Integer)
        ' An accepted row stays in Rows, marked deleted, when it is deleted: the IDs of the others hold.
        Table.Rows(index).AcceptChanges()
        ResultData.Items.Add(New RESULTDATAITEM With {.lParam = m_iCookie Or (index << 16)})
        ResultData.UpdateItem(CUInt(ResultData.Items.Count - 1))
    End Sub
    Public Sub DeleteItem(ByVal lParam As Integer)
        ResultData.Items.RemoveAll(Function(i) i.lParam = lParam)
    End Sub
    Public Function GetSelectedItem() As RESULTDATAITEM
        Dim i = ResultData.Items.FindIndex(Function(r) r.Selected)
        Return New RESULTDATAITEM With {.nIndex = i, .lParam = If(i < 0, 0, ResultData.Items(i).lParam)}
    End Function
End Class

Public Class RESULTDATAITEM
    Public nIndex, lParam As Integer
    Public Text As String
    Public Selected As Boolean
End Class

Public Class NodeEventArgs
    Inherits EventArgs
End Class

Public Class NameValueArgs
    Inherits NodeEventArgs
    Public Val As Object
End Class

Public Interface IPropertySheetCallback
End Interface

Public Enum MMC_CONSOLE_VERB
    MMC_VERB_DELETE
    MMC_VERB_PROPERTIES
    MMC_VERB_RENAME
End Enum

Public Enum MMC_BUTTON_STATE
    MMC_BUTTON_STATE_ENABLED = 1
End Enum

Public Class SnapinException
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class About
    Public Property Description As String
    Public MainIconName, SmallOpenImageName, SmallClosedImageName, LargeImageName As String
End Class

Public Class SnapinInAttribute
    Inherits Attribute
    Public ReadOnly Name, Provider, Version As String
    Public Sub New(ByVal name As String, ByVal provider As String, ByVal version As String)
        Me.Name = name
        Me.Provider = provider
        Me.Version = version
    End Sub
End Class

Public Class AboutSnapinAttribute
    Inherits Attribute
    Public ReadOnly Snapin As Type
    Public Sub New(ByVal snapin As Type)
        Me.Snapin = snapin
    End Sub
End Class
