' Base scope node that splits setup into overridable hooks and reacts to console events.
' Initialize runs the base setup, then InitNode, InitChildNodes, InitNodeMenuItems and
' InitNodePropertyPages in that order, so subclasses override only the steps they need. A
' properties query turns EditMode on, and the user-event handler reads that flag to choose between
' renaming this node and adding a new one.
Imports Ironring.Management.MMC

Public Class MyBaseNode
    Inherits BaseNode
    Protected lpProvider As IPropertySheetCallback
    Protected handler As IntPtr
    Public Sub New(ByVal snapin As SnapinBase)
        MyBase.New(snapin)
    End Sub
    Public Sub New(ByVal snapin As SnapinBase, ByVal parentNode As BaseNode)
        MyBase.New(snapin, parentNode)
    End Sub
    ''' <summary>
    ''' The hooks run after MyBase.Initialize, so the base node is set up before any subclass step
    ''' touches it.
    ''' </summary>
    Public Overloads Overrides Sub Initialize()
        MyBase.Initialize()
        InitNode()
        InitChildNodes()
        InitNodeMenuItems()
        InitNodePropertyPages()
    End Sub
    Protected Overridable Sub InitNode()
    End Sub
    Protected Overridable Sub InitChildNodes()
    End Sub
    Protected Overridable Sub InitNodeMenuItems()
    End Sub
    Protected Overridable Sub InitNodePropertyPages()
    End Sub

    Private Sub Node_OnQueryPropertiesEvent(ByVal sender As Object, ByVal args As NodeEventArgs) Handles MyBase.OnQueryPropertiesEvent
        Me.EditMode = True
    End Sub

    Private Sub Node_OnUserEvent(ByVal sender As Object, ByVal args As NodeEventArgs) Handles MyBase.OnUserEvent
        Dim e As NameValueArgs = args
        Dim newNode As BaseNode = e.Val

        ' EditMode comes from the properties query, and in that case the incoming node only
        ' supplies a new display name for this node.
        If EditMode Then
            OnRename(newNode.DisplayName)
            Return
        End If

        ' Otherwise the new node joins this node's parent and is then selected and expanded in the
        ' console.
        Me.ParentNode.AddChild(newNode)
        newNode.Insert(Me.ParentNode)
        Me.Snapin.ResultViewConsole.SelectScopeItem(newNode.HScopeItem)
        Me.Snapin.ConsoleNameSpace.Expand(newNode.HScopeItem)
    End Sub

    Private Sub Node_OnDeleteEvent(ByVal sender As Object, ByVal args As NodeEventArgs) Handles MyBase.OnDeleteEvent
        Dim n As BaseNode = sender
        Trace.WriteLine(String.Format("OnDeleteEvent: sender={0}", n.DisplayName))
        n.Remove(False)
    End Sub

    Public Overrides Function OnRename(ByVal newName As String) As Boolean
        Me.DisplayName = newName
        Return True
    End Function

    Default Public Property ConsoleVerb(ByVal cmd As MMC_CONSOLE_VERB) As Boolean
        Get
            Return MyBase.GetVerbState(cmd, MMC_BUTTON_STATE.MMC_BUTTON_STATE_ENABLED)
        End Get
        Set(ByVal Value As Boolean)
            Me.SetVerbState(cmd, MMC_BUTTON_STATE.MMC_BUTTON_STATE_ENABLED, Value)
        End Set
    End Property

End Class
