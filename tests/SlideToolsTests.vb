Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Xunit

Public Class SlideToolsTests
    ''' <summary>
    ''' Each slide's first shape is its title placeholder, because NewPresentation builds every
    ''' slide with the title layout, so this yields the slides' title texts in order.
    ''' </summary>
    Private Shared Function Titles(ByVal p As Presentation) As String()
        Return p.Slides.Cast(Of Slide)().Select(Function(s) s.Shapes(1).TextFrame.TextRange.Text).ToArray()
    End Function

    <Fact>
    Public Sub 组件复制_CopiesTheSelectedShapeIntoAGrid()
        Dim pres As Presentation = TestHost.NewPresentation("A")
        ' A title slide already holds two placeholders, so this box becomes the third shape and
        ' the source of the grid.
        Dim box As Shape = pres.Slides(1).Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 20, 30, 100, 50)
        box.Select()
        Using d As New DialogAnswerer("2*3")
            TestHost.Click(TestHost.NewRibbon(), "Button7")
        End Using
        ' Skipping the two placeholders leaves the original box plus its copies, so the original
        ' counts as the grid's first cell and 2*3 gives 6 shapes, not 7.
        Dim grid = pres.Slides(1).Shapes.Cast(Of Shape)().Skip(2).ToList()
        Assert.Equal(6, grid.Count)
        Assert.All(grid, Sub(s) Assert.Equal({100.0F, 50.0F}, {s.Width, s.Height}))
        Dim places = grid.Select(Function(s) s.Left & "," & s.Top).OrderBy(Function(x) x).ToArray()
        ' Lefts step by 110 (width 100 plus a 10 gap) over 3 columns and tops by 60 (height 50
        ' plus 10) over 2 rows, from the box at 20,30; the strings sort as text, so "130" comes
        ' before "20".
        Assert.Equal({"130,30", "130,90", "20,30", "20,90", "240,30", "240,90"}, places)
    End Sub

    <Fact>
    Public Sub 组件复制_RefusesNoSelectionAndInputNotRowsByColumns()
        Dim pres As Presentation = TestHost.NewPresentation("A")
        Dim ribbon As PPTJingLing.Ribbon1 = TestHost.NewRibbon()
        Using d As New DialogAnswerer("2*3")
            TestHost.Click(ribbon, "Button7")
            ' Only the warning appears, so the selection is checked before any input box opens and
            ' the queued answer is never used.
            Assert.Equal({"友情提示: 请先选定要复制的组件。"}, d.Seen)
        End Using
        pres.Slides(1).Shapes(1).Select()
        Using d As New DialogAnswerer("3x4")
            TestHost.Click(ribbon, "Button7")
            ' Contains is used because the input box itself is also recorded before the format
            ' warning.
            Assert.Contains("友情提示: 请按【3*4】这种格式录入行数和列数。", d.Seen)
        End Using
        ' Neither refusal added a shape: the slide still holds just its two placeholders.
        Assert.Equal(2, pres.Slides(1).Shapes.Count)
    End Sub

    <Fact>
    Public Sub 创意仿制_AddsTheSameShapesEmptiedAfterTheCurrentSlide()
        Dim pres As Presentation = TestHost.NewPresentation("A", "B")
        ' Giving the second placeholder text as well checks that every copied shape is emptied,
        ' not only the title.
        pres.Slides(1).Shapes(2).TextFrame.TextRange.Text = "sub"
        pres.Slides(1).Select()
        TestHost.Click(TestHost.NewRibbon(), "Button8")
        ' The new slide's title is empty and sits directly after the current slide, before B.
        Assert.Equal({"A", "", "B"}, Titles(pres))
        Dim made As Slide = pres.Slides(2)
        Assert.Same(made, TestHost.App.ActiveWindow.View.Slide)
        For i As Integer = 1 To 2
            Dim was As Shape = pres.Slides(1).Shapes(i), now As Shape = made.Shapes(i)
            ' Each copy keeps the source shape's position and size exactly.
            Assert.Equal({was.Left, was.Top, was.Width, was.Height}, {now.Left, now.Top, now.Width, now.Height})
            Assert.Equal("", now.TextFrame.TextRange.Text)
        Next
        Assert.Equal(2, made.Shapes.Count)
    End Sub

    <Fact>
    Public Sub 文件分割_SavesEachRunOfSlidesBesideTheFile()
        Dim pres As Presentation = TestHost.NewPresentation("1", "2", "3", "4", "5")
        Dim dir As String = TestHost.TempFolder()
        pres.SaveAs(dir & "deck.pptx")
        ' The page numbers may come in any order: starts 2 and 4 split five slides into the runs
        ' 1, 2 to 3 and 4 to 5.
        Using d As New DialogAnswerer("4,2")
            TestHost.Click(TestHost.NewRibbon(), "Button9")
        End Using
        Dim parts = {"deck_1.pptx", "deck_2.pptx", "deck_3.pptx"}.Select(Function(n) Titles(TestHost.App.Presentations.Open(dir & n))).ToArray()
        Assert.Equal({({"1"}), ({"2", "3"}), ({"4", "5"})}, parts)
        Assert.Equal({"1", "2", "3", "4", "5"}, Titles(TestHost.App.Presentations.Open(dir & "deck.pptx")))
        ' The folder holds the three parts plus the untouched original, and nothing else.
        Assert.Equal(4, IO.Directory.GetFiles(dir).Length)
    End Sub

    <Fact>
    Public Sub 文件分割_RefusesANumberOutsideTheDeck()
        Dim pres As Presentation = TestHost.NewPresentation("1", "2", "3")
        Dim dir As String = TestHost.TempFolder()
        pres.SaveAs(dir & "deck.pptx")
        Using d As New DialogAnswerer("2,4")
            TestHost.Click(TestHost.NewRibbon(), "Button9")
            ' A page beyond the deck's count is refused even when the other number is valid.
            Assert.Contains("友情提示: 页码【4】不在 1 到 3 之间，请重新指定。", d.Seen)
        End Using
        ' No part file is written once any number is refused.
        Assert.Equal({dir & "deck.pptx"}, IO.Directory.GetFiles(dir))
    End Sub

    <Fact>
    Public Sub 设置超链接_SetsLinksFromTheTextAndClearsThem()
        Dim pres As Presentation = TestHost.NewPresentation("A", "B", "C")
        Dim shp As Shape = pres.Slides(1).Shapes(2)
        ' The same Hyperlink object is read after every click below.
        Dim link As Hyperlink = shp.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink
        Dim ribbon As PPTJingLing.Ribbon1 = TestHost.NewRibbon()
        Dim folder As String = TestHost.TempFolder()
        shp.Select()
        For Each t In {({"3", "", "3"}), ({"me@mail.example", "mailto:me@mail.example", ""}), ({"https://site.example/a", "https://site.example/a", ""}), ({folder, folder, ""})}
            shp.TextFrame.TextRange.Text = t(0)
            Using d As New DialogAnswerer()
                TestHost.Click(ribbon, "Button16")
            End Using
            ' A bare number becomes a slide SubAddress with no Address; mail text gains a mailto:
            ' prefix, while web addresses and local paths are used unchanged.
            Assert.Equal({t(1), t(2)}, {link.Address, link.SubAddress})
            Using d As New DialogAnswerer()
                ' A second click on a linked shape clears the link instead of setting it again.
                TestHost.Click(ribbon, "Button16")
                Assert.Equal({"友情提示: 已清除超链接。"}, d.Seen)
            End Using
            Assert.Equal({"", ""}, {link.Address, link.SubAddress})
        Next
    End Sub

    <Fact>
    Public Sub 设置超链接_RefusesOtherText()
        Dim pres As Presentation = TestHost.NewPresentation("你好")
        Dim shp As Shape = pres.Slides(1).Shapes(1)
        ' Only text inside the shape is selected here, yet the refusal concerns its content, so
        ' the shape is still found.
        shp.TextFrame.TextRange.Select()
        Using d As New DialogAnswerer()
            TestHost.Click(TestHost.NewRibbon(), "Button16")
            Assert.Equal({"友情提示: 请在对象中输入幻灯片页码、邮件地址、网址或者本地文件、文件夹的路径。"}, d.Seen)
        End Using
        ' The refused text leaves both parts of the link empty.
        Assert.Equal("", shp.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.Address & shp.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.SubAddress)
    End Sub

    <Fact>
    Public Sub 更多_OpensTheHelpPages()
        TestHost.NewPresentation("A")
        ' Clearing the list first means only the link followed by this click is compared.
        TestHost.App.FollowedHyperlinks.Clear()
        TestHost.Click(TestHost.NewRibbon(), "Button14")
        Assert.Equal({"http://ppt-help.example/PPT/Teaching/"}, TestHost.App.FollowedHyperlinks)
    End Sub
End Class
