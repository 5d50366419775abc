<Guid("0F1E2D3C-4B5A-6978-8796-A5B4C3D2E1F0")> Public Class Letters
    Inherits MyReportNode
    Public Sub New(ByVal snapin As SnapinBase, ByVal parentNode As BaseNode)
        MyBase.New(snapin, parentNode)
    End Sub
    Protected Overrides Sub InitData()
        Table.Columns.Add("Letter")
        For Each letter In {"a", "b", "c"}
            Table.Rows.Add(letter)
        Next
    End Sub
End Class

Public Class JobTests
    Private ReadOnly mmc As New MMCConsole
    ''' <summary>
    ''' Load inserts the root node with parent Nothing, so it is the only scope item whose parent
    ''' handle is 0, and Tree() starts from it.
    ''' </summary>
    Private ReadOnly root As MyBaseNode = mmc.Load(GetType(SampleSnapin)).RootNode

    ''' <summary>
    ''' AddChild comes first because it links the node into root.Children and sets its ParentNode.
    ''' Insert then takes a scope handle filed under root's HScopeItem and runs Initialize, so the
    ''' node's setup sees it already placed in the tree.
    ''' </summary>
    Private Function UnderRoot(Of T As BaseNode)(ByVal node As T) As T
        root.AddChild(node)
        node.Insert(root)
        Return node
    End Function
    Private Function ShownLetters() As Letters
        Dim node = UnderRoot(New Letters(mmc.Snapin, root))
        ' Selecting clears Items and, because Letters is a ReportNode, lists every row not marked
        ' deleted. UpdateItem builds each item's text from the row's ItemArray, which gives "a",
        ' "b" and "c".
        mmc.SelectScopeItem(node.HScopeItem)
        Return node
    End Function
    Private Function Texts() As String()
        Return mmc.Items.Select(Function(i) i.Text).ToArray()
    End Function

    <Fact> Sub Job1_LoadShowsTheRootNode()
        ' Tree() prints each node whose parent handle matches, then that node's children indented
        ' two more spaces, ending every line with vbLf.
        Assert.Equal("Sample Root Node" & vbLf, mmc.Tree())
    End Sub

    <Fact> Sub Job2_EntryAndAbout()
        Dim entry = MMCConsole.Entry(GetType(SampleSnapin))
        Assert.Equal({"VB.NET Snapin", "Company Name", "1.0.0.0"}, {entry.Name, entry.Provider, entry.Version})
        Dim about = MMCConsole.AboutOf(GetType(SampleSnapin))
        Assert.Equal("Sample of VB.NET MMC Snapin", about.Description)
        For Each name In {about.MainIconName, about.SmallOpenImageName, about.SmallClosedImageName, about.LargeImageName}
            Assert.Equal("MMCVBNET.snapin.Ico", name)
            ' LoadIcon returns Nothing only for an empty name, so NotEmpty holds only if the name
            ' exists as a manifest resource in the snap-in's assembly.
            Assert.NotEmpty(mmc.LoadIcon(name))
        Next
    End Sub

    <Fact> Sub Job3_ImagesAreLoaded()
        Assert.Equal({"", "", "RalroRen.MMC.Open.ico", "RalroRen.MMC.Closed.ico", "RalroRen.MMC.snapin.Ico"}, mmc.Snapin.Images)
        Assert.Equal({"", "", "RalroRen.MMC.Open.ico", "RalroRen.MMC.Closed.ico", "RalroRen.MMC.Happy.ico", "RalroRen.MMC.snapin.Ico"}, BaseNode.DefaultResultPaneImages)
        ' Names and images line up index by index. The two "" slots become Nothing, and every
        ' other entry holds the icon's bytes.
        Assert.Equal({True, True, False, False, False}, mmc.ScopeImages.Select(Function(i) i Is Nothing))
        Assert.Equal({True, True, False, False, False, False}, mmc.ResultImages.Select(Function(i) i Is Nothing))
    End Sub

    <Fact> Sub Job4_RenameVerb()
        ' The console calls OnRename only while the rename verb is enabled for the node.
        root(MMC_CONSOLE_VERB.MMC_VERB_RENAME) = True
        mmc.Rename(root, "Renamed")
        Assert.Equal("Renamed" & vbLf, mmc.Tree())
    End Sub

    <Fact> Sub Job5_PropertiesThenUserEventRenames()
        root(MMC_CONSOLE_VERB.MMC_VERB_PROPERTIES) = True
        mmc.Properties(root)
        root.RaiseUserEvent(New MyBaseNode(mmc.Snapin) With {.DisplayName = "Edited"})
        Assert.Equal("Edited" & vbLf, mmc.Tree())
    End Sub

    <Fact> Sub Job6_UserEventAddsNodeUnderParent()
        Dim child = UnderRoot(New MyBaseNode(mmc.Snapin, root) With {.DisplayName = "Child"})
        Dim added As New MyBaseNode(mmc.Snapin) With {.DisplayName = "Added"}
        ' The user event is raised on the child, yet the new node is expected as the child's
        ' sibling under root. Its new scope item is expected to be selected and expanded.
        child.RaiseUserEvent(added)
        Assert.Equal({child, added}, root.Children)
        Assert.Equal("Sample Root Node" & vbLf & "  Child" & vbLf & "  Added" & vbLf, mmc.Tree())
        Assert.Equal(added.HScopeItem, mmc.SelectedScopeItem)
        Assert.Contains(added.HScopeItem, mmc.Expanded)
    End Sub

    <Fact> Sub Job7_DeleteRemovesNode()
        Dim child = UnderRoot(New MyBaseNode(mmc.Snapin, root))
        child(MMC_CONSOLE_VERB.MMC_VERB_DELETE) = True
        mmc.Delete(child)
        Assert.Empty(root.Children)
        Assert.Equal("Sample Root Node" & vbLf, mmc.Tree())
    End Sub

    <Fact> Sub Job8_ConsoleOffersOnlyEnabledVerbs()
        Dim child = UnderRoot(New MyBaseNode(mmc.Snapin, root) With {.DisplayName = "Child"})
        ' Enabling and then disabling rename leaves no verb enabled, so the console ignores
        ' Rename, Delete and Properties. The user event passes through no verb check and still
        ' adds a node.
        child(MMC_CONSOLE_VERB.MMC_VERB_RENAME) = True
        child(MMC_CONSOLE_VERB.MMC_VERB_RENAME) = False
        mmc.Rename(child, "Renamed")
        mmc.Delete(child)
        mmc.Properties(child)
        child.RaiseUserEvent(New MyBaseNode(mmc.Snapin) With {.DisplayName = "Added"})
        Assert.Equal("Sample Root Node" & vbLf & "  Child" & vbLf & "  Added" & vbLf, mmc.Tree())
    End Sub

    <Fact> Sub Job9_UserEventAddsRow()
        Dim node = ShownLetters()
        Dim row = node.Table.NewRow()
        row(0) = "d"
        node.RaiseUserEvent(row)
        ' The row is appended at index 3, so its item's lParam carries row ID 3, and UpdateItem
        ' reads "d" back from that row.
        Assert.Same(row, node.Table.Rows(3))
        Assert.Equal({"a", "b", "c", "d"}, Texts())
    End Sub

    <Fact> Sub Job10_PropertiesThenUserEventRefreshesRow()
        Dim node = ShownLetters()
        mmc.Items(1).Selected = True
        node(MMC_CONSOLE_VERB.MMC_VERB_PROPERTIES) = True
        mmc.Properties(node)
        ' The selection is cleared before the user event, so the refresh of row 1 cannot come from
        ' the current selection.
        mmc.Items(1).Selected = False
        node.Table.Rows(1)(0) = "B"
        node.RaiseUserEvent(node.Table.Rows(1))
        Assert.Equal({"a", "B", "c"}, Texts())
    End Sub

    <Fact> Sub Job11_DeleteSelectedRows()
        Dim node = ShownLetters()
        node(MMC_CONSOLE_VERB.MMC_VERB_DELETE) = True
        ' Items 0 and 2 stand for rows a and c. Deleted rows that were accepted stay in Rows
        ' marked Deleted, so b keeps row ID 1, and Table.Select() returns only b. A second Delete
        ' with nothing selected changes nothing.
        mmc.Items(0).Selected = True
        mmc.Items(2).Selected = True
        mmc.Delete(node)
        Assert.Equal({"b"}, Texts())
        ' GetTableRowID shifts lParam right 16 bits. For b, lParam is the cookie Or (1 << 16), so
        ' the shift gives 1 for any cookie below 65536.
        Assert.Equal("b", CStr(node.Table.Rows(node.GetTableRowID(mmc.Items(0).lParam))(0)))
        Assert.Single(node.Table.Select())
        mmc.Delete(node)
        Assert.Equal({"b"}, Texts())
    End Sub

    <Fact> Sub Job12_GuidComesFromAttribute()
        ' The Guid is expected to come from the Guid attribute on Letters, and reading it on a
        ' plain MyReportNode is expected to throw SnapinException.
        Assert.Equal(New Guid("0F1E2D3C-4B5A-6978-8796-A5B4C3D2E1F0"), New Letters(mmc.Snapin, root).Guid)
        Assert.Throws(Of SnapinException)(Function() New MyReportNode(mmc.Snapin).Guid)
    End Sub
End Class
