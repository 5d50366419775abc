' About information for the console: the attribute links it to SampleSnapin, and the constructor
' sets its description and one icon name that is used for all four images.
Imports System.Runtime.InteropServices
Imports Ironring.Management.MMC

<GuidAttribute("A969548A-231B-41c3-B82C-F60B936040F9")> _
<AboutSnapinAttribute(GetType(SampleSnapin))> Public Class SampleSnapinAbout
    Inherits About

    Sub New()
        MyBase.New()
        Me.Description() = "Sample of VB.NET MMC Snapin"
        Me.MainIconName = "MMCVBNET.snapin.Ico"
        Me.SmallOpenImageName = "MMCVBNET.snapin.Ico"
        Me.SmallClosedImageName = "MMCVBNET.snapin.Ico"
        Me.LargeImageName = "MMCVBNET.snapin.Ico"
    End Sub
End Class
