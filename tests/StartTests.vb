Imports Xunit

Public Class StartTests
    <Fact>
    Public Sub ThisAddIn_Startup_SetsBothGlobals()
        ' AddIn raises Startup only once per process, so both global holders must point to this
        ' same instance.
        Dim started As PPTJingLing.ThisAddIn = TestHost.AddIn
        Assert.Same(started, PPTJingLing.Globals.ThisAddIn)
        Assert.Same(started, Global.Globals.AddInGlobals.ThisAddIn)
        Assert.NotNull(PPTJingLing.Globals.Factory)
        Assert.Same(PPTJingLing.Globals.Factory, Global.Globals.AddInGlobals.GetFactory())
    End Sub

    <Fact>
    Public Sub ThisAddIn_GetRibbons_IsRefusedByTheLicenceCheck()
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() TestHost.AddIn.GetRibbons())
        ' The refusal may arrive wrapped, so the inner exception is checked whenever one is
        ' present.
        Assert.IsType(Of System.ComponentModel.LicenseException)(If(ex.InnerException, ex))
    End Sub

    <Fact>
    Public Sub Ribbon1_BuildsItsTabGroupsAndButtons()
        Dim ribbon As PPTJingLing.Ribbon1 = TestHost.NewRibbon()
        Dim tab = Assert.Single(ribbon.Tabs)
        Assert.Equal({"常用", "声音", "更多"}, tab.Groups.Select(Function(g) g.Label).ToArray())
        Assert.Equal(20, ribbon.Buttons().Count)
        Assert.Equal("图片识别", ribbon.Buttons().First().Label)
        ' The three groups hold 14, 5 and 1 buttons, adding up to the 20 that Buttons returns.
        Assert.Equal({14, 5, 1}, tab.Groups.Select(Function(g) g.Items.Count).ToArray())
    End Sub
End Class
