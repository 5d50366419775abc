' Snapin entry class that, when constructed, creates the root node and then registers the images
' for the scope pane and the result pane.
Imports System.Runtime.InteropServices
Imports Ironring.Management.MMC

<GuidAttribute("7CF9023C-38E4-44b8-9F1E-BBA2E8A4F411")> _
<ProgId("MMCVBNET.SampleSnapin")> _
<SnapinInAttribute("VB.NET Snapin", "Company Name", "1.0.0.0")> Public Class SampleSnapin
    Inherits SnapinBase

    ' shared images
    Dim m_SharedResultViewImages As New ImageList
    Private intOpenFolderImage As Integer = 0
    Private intCloseFolderImage As Integer = 0

    Public Sub New()
        InitNodes()
        InitScopeViewImages()
        InitResultViewImages()
    End Sub

    Public Sub InitScopeViewImages()
        ' AddImage returns the index it assigned, so the two empty entries record the close-folder
        ' and open-folder indices before the icon files are added.
        Me.intCloseFolderImage = AddImage("")
        Me.intOpenFolderImage = AddImage("")
        AddImage("RalroRen.MMC.Open.ico")
        AddImage("RalroRen.MMC.Closed.ico")
        AddImage("RalroRen.MMC.snapin.Ico")
    End Sub

    Public Sub InitResultViewImages()
        m_SharedResultViewImages.Add("")  ' this is a placeholder for the operating system look
        m_SharedResultViewImages.Add("")  ' this is a placeholder for the operating system look

        m_SharedResultViewImages.Add("RalroRen.MMC.Open.ico")

        m_SharedResultViewImages.Add("RalroRen.MMC.Closed.ico")
        m_SharedResultViewImages.Add("RalroRen.MMC.Happy.ico")
        m_SharedResultViewImages.Add("RalroRen.MMC.snapin.Ico")

        ' This is set on the BaseNode type itself, so every node shares this one image list.
        BaseNode.DefaultResultPaneImages = m_SharedResultViewImages
    End Sub

    Public Sub InitNodes()
        Me.RootNode() = New RootNode(Me)
    End Sub
End Class
