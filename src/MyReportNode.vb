' Base result-list node that links list items to rows of a data table. Initialize runs the base
' setup, then six overridable hooks ending with InitData, so images, menus and pages are set up
' before data is loaded. A properties query stores the selected item's table row in SelectedRowID
' and sets EditMode. The user event then either refreshes that row's list item or inserts a new
' DataRow. A delete removes each selected item from both the table and the list.
Imports Ironring.Management.MMC
Imports System.Data
Imports System.Runtime.InteropServices

Public Class MyReportNode
    Inherits ReportNode
    Protected lpProvider As IPropertySheetCallback
    Protected handler As IntPtr
    Protected _selectedRowID As Integer
    Public Property SelectedRowID() As Integer
        Get
            Return _selectedRowID
        End Get
        Set(ByVal Value As Integer)
            _selectedRowID = Value
        End Set
    End Property
    Public Sub New(ByVal snapin As SnapinBase)
        MyBase.New(snapin)
    End Sub
    Public Sub New(ByVal snapin As SnapinBase, ByVal parentNode As BaseNode)
        MyBase.New(snapin, parentNode)
    End Sub
    Public Overloads Overrides Sub Initialize()
        MyBase.Initialize()
        InitResultViewImages()
        InitNode()
        InitChildNodes()
        InitNodeMenuItems()
        InitNodePropertyPages()
        InitData()
    End Sub
    Protected Overridable Sub InitResultViewImages()
    End Sub
    Protected Overridable Sub InitNode()
    End Sub
    Protected Overridable Sub InitChildNodes()
    End Sub
    Protected Overridable Sub InitNodeMenuItems()
    End Sub
    Protected Overridable Sub InitNodePropertyPages()
    End Sub
    Protected Overridable Sub InitData()
    End Sub

    Private Sub Node_OnQueryPropertiesEvent(ByVal sender As Object, ByVal args As NodeEventArgs) Handles MyBase.OnQueryPropertiesEvent
        ' Maps the selected item's lParam back to a table row index before entering edit mode.
        Me.SelectedRowID = Me.GetTableRowID(Me.SelectedItem.lParam)
        Me.EditMode = True
    End Sub

    Private Sub Node_OnUserEvent(ByVal sender As Object, ByVal args As NodeEventArgs) Handles MyBase.OnUserEvent
        Dim e As NameValueArgs = args
        Dim newDataRow As DataRow = e.Val
        Dim lParam As Integer
        Dim id As UInteger
        If Me.EditMode Then
            ' Rebuilds the item's lParam with the node cookie in the low bits and the row index
            ' shifted left by 16; for cookie 3 and row 2 that gives 3 Or 131072 = 131075.
            lParam = Me.m_iCookie Or (Me._selectedRowID << 16)
            Me.ResultData.FindItemByLParam(lParam, id)
            ResultData.UpdateItem(id)
            Return
        End If
        ' Passes the current row count as the position for the new row.
        Me.InsertItem(newDataRow, Me.Table.Rows.Count)
    End Sub
    Default Public Property ConsoleVerb(ByVal cmd As MMC_CONSOLE_VERB) As Boolean
        Get
            Return MyBase.GetVerbState(cmd, MMC_BUTTON_STATE.MMC_BUTTON_STATE_ENABLED)
        End Get
        Set(ByVal Value As Boolean)
            Me.SetVerbState(cmd, MMC_BUTTON_STATE.MMC_BUTTON_STATE_ENABLED, Value)
        End Set
    End Property


    Protected ReadOnly Property SelectedItem() As RESULTDATAITEM
        Get
            Return Me.GetSelectedItem
        End Get
    End Property

    Private Sub MyReportNode_OnDeleteEvent(ByVal sender As Object, ByVal args As Ironring.Management.MMC.NodeEventArgs) Handles MyBase.OnDeleteEvent
        Dim item As RESULTDATAITEM = Me.GetSelectedItem
        Dim index As Integer
        ' Reads the selection again after each deletion and stops when nIndex is -1, so several
        ' selected items are removed one at a time.
        While (item.nIndex <> -1)
            index = Me.GetTableRowID(item.lParam)
            Me.Table.Rows(index).Delete()
            Me.DeleteItem(item.lParam)
            item = Me.GetSelectedItem
        End While
    End Sub
    Public Overrides Property Guid() As System.Guid
        Get
            ' Looks up GuidAttribute on the runtime type, including inherited ones, so a
            ' subclass's attribute supplies the value; with none, it throws.
            Dim aAttribs As Object() = Me.GetType().GetCustomAttributes(GetType(GuidAttribute), True)
            If (aAttribs.Length = 0) Then
                Throw New SnapinException("Failed ot find GuidAttribute on Node class")
            Else
                Return New System.Guid(CType(aAttribs(0), GuidAttribute).Value)
            End If
        End Get
        Set(ByVal Value As System.Guid)
            m_guid = Value
        End Set
    End Property
End Class
