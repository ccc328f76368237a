Namespace PPTJingLing
''' <summary>
''' The add-in class the host loads. On Startup it publishes itself and the host's factory to both
''' globals; the ribbons it hands the host come from the licensed ribbon collection.
''' </summary>
Public Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    Private ReadOnly _factory As Microsoft.Office.Tools.Factory

    Public Sub New(ByVal factory As Microsoft.Office.Tools.Factory)
        _factory = factory
    End Sub

    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup
        Globals.ThisAddIn = Me
        Globals.Factory = _factory
        Global.Globals.AddInGlobals.ThisAddIn = Me
        Global.Globals.AddInGlobals.SetFactory(_factory)
    End Sub

    Protected Overrides Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.RibbonBase()
        Return New Microsoft.Office.Tools.Ribbon.RibbonBase() {Global.Globals.AddInGlobals.GetRibbon().Ribbon1}
    End Function
End Class
End Namespace
