' Gives typed access to the Ribbon1 instance kept by the Office ribbon collection base, which is
' built from the ribbon factory passed in.
Namespace PresentationRibbons
    <Global.System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0")> _
    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Friend NotInheritable Class PresentationRibbonCollection
        Inherits Global.Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

        <Global.System.Diagnostics.DebuggerNonUserCode()> _
        Friend ReadOnly Property Ribbon1() As Global.PPTJingLing.Ribbon1
            Get
                ' Fetched from the base collection by type on each read, with no field cached
                ' here.
                Return Me.GetRibbon(Of Global.PPTJingLing.Ribbon1)()
            End Get
        End Property

        Friend Sub New(ByVal e As Global.Microsoft.Office.Tools.Ribbon.RibbonFactory)
            MyBase.New(e)
        End Sub
    End Class
End Namespace
