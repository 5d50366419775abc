' Stand-in for MMC's console, the host: it creates and loads a snap-in, keeps the scope tree, the result
' list of the node shown and the image lists, and passes on the user's rename, properties and delete.

Public Class MMCConsole
    Public Snapin As SnapinBase
    ' Scope items by handle; a root item's parent is 0.
    Public ReadOnly Scope As New Dictionary(Of Integer, (Node As BaseNode, Parent As Integer))
    Public SelectedScopeItem As Integer
    Public ReadOnly Expanded As New HashSet(Of Integer)
    Public ReadOnly Items As New List(Of RESULTDATAITEM)
    Public ScopeImages, ResultImages As List(Of Byte())
    Private lastHandle As Integer

    Public Shared Function Entry(ByVal snapinClass As Type) As SnapinInAttribute
        Return snapinClass.GetCustomAttribute(Of SnapinInAttribute)()
    End Function
    Public Shared Function AboutOf(ByVal snapinClass As Type) As About
        Return Activator.CreateInstance(snapinClass.Assembly.GetTypes().First(
            Function(t) t.GetCustomAttribute(Of AboutSnapinAttribute)()?.Snapin Is snapinClass))
    End Function

    Public Function Load(ByVal snapinClass As Type) As SnapinBase
        Snapin = Activator.CreateInstance(snapinClass)
        Snapin.ResultViewConsole = Me
        Snapin.ConsoleNameSpace = Me
        ScopeImages = Snapin.Images.Select(Function(n) LoadIcon(n)).ToList()
        ResultImages = BaseNode.DefaultResultPaneImages.Select(Function(n) LoadIcon(n)).ToList()
        Snapin.RootNode.Insert(Nothing)
        Return Snapin
    End Function
    ' An icon from the snap-in's assembly by resource name; "" is a blank slot.
    Public Function LoadIcon(ByVal name As String) As Byte()
        If name = "" Then Return Nothing
        Dim icon As New IO.MemoryStream
        Snapin.GetType().Assembly.GetManifestResourceStream(name).CopyTo(icon)
        Return icon.ToArray()
    End Function

    Public Function InsertItem(ByVal node As BaseNode, ByVal parent As BaseNode) As Integer
        lastHandle += 1
        Scope.Add(lastHandle, (node, If(parent?.HScopeItem, 0)))
        Return lastHandle
    End Function
    Public Sub DeleteItem(ByVal hScopeItem As Integer)
        Scope.Remove(hScopeItem)
    End Sub
    Public Sub Expand(ByVal hScopeItem As UInteger)
        Expanded.Add(CInt(hScopeItem))
    End Sub
    ' Shows the item's node: a report node lists its rows in the result pane.
    Public Sub SelectScopeItem(ByVal hScopeItem As Integer)
        SelectedScopeItem = hScopeItem
        Items.Clear()
        TryCast(Scope(hScopeItem).Node, ReportNode)?.ListItems()
    End Sub
    Public Function Tree(Optional ByVal parent As Integer = 0, Optional ByVal indent As String = "") As String
        Return String.Concat(Scope.Where(Function(s) s.Value.Parent = parent).Select(
            Function(s) indent & s.Value.Node.DisplayName & vbLf & Tree(s.Key, indent & "  ")))
    End Function

    Public Sub FindItemByLParam(ByVal lParam As Integer, ByRef id As UInteger)
        id = CUInt(Items.FindIndex(Function(i) i.lParam = lParam))
    End Sub
    ' Rereads the item's text from its row in the shown node's table.
    Public Sub UpdateItem(ByVal id As UInteger)
        Dim node As ReportNode = Scope(SelectedScopeItem).Node
        Items(id).Text = String.Join(", ", node.Table.Rows(node.GetTableRowID(Items(id).lParam)).ItemArray)
    End Sub

    ' The user's actions, offered only while the node enables the verb.
    Public Sub Rename(ByVal node As BaseNode, ByVal newName As String)
        If Offers(node, MMC_CONSOLE_VERB.MMC_VERB_RENAME) Then node.OnRename(newName)
    End Sub
    Public Sub Properties(ByVal node As BaseNode)
        If Offers(node, MMC_CONSOLE_VERB.MMC_VERB_PROPERTIES) Then node.RaiseQueryProperties()
    End Sub
    Public Sub Delete(ByVal node As BaseNode)
        If Offers(node, MMC_CONSOLE_VERB.MMC_VERB_DELETE) Then node.RaiseDelete()
    End Sub
    Private Function Offers(ByVal node As BaseNode, ByVal verb As MMC_CONSOLE_VERB) As Boolean
        Return node.GetVerbState(verb, MMC_BUTTON_STATE.MMC_BUTTON_STATE_ENABLED)
    End Function
End Class
