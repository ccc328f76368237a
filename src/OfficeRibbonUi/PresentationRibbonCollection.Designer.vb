Namespace OfficeRibbonUi
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll","14.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.ComponentModel.LicenseProviderAttribute(GetType(Global.Licensing.FileLicenseProvider))>  _
Friend NotInheritable Class PresentationRibbonCollection
    Inherits Global.Microsoft.Office.Tools.Ribbon.RibbonCollectionBase
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend ReadOnly Property Ribbon1() As Global.PPTJingLing.Ribbon1
        Get
            Return Me.GetRibbon(Of Global.PPTJingLing.Ribbon1)()
        End Get
    End Property
    
    Friend Sub New(ByVal e As Global.Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(e)
        Global.App.Core.Bootstrap.Prepare()
    End Sub
    
    Shared Sub New()
        Global.System.ComponentModel.LicenseManager.Validate(GetType(Global.OfficeRibbonUi.PresentationRibbonCollection))
    End Sub
End Class
End Namespace
