Imports System.Drawing
Imports Microsoft.Office.Core
Imports Xunit
Imports Word = Microsoft.Office.Interop.Word

''' <summary>Ribbon Buttons 1 to 6: recognising pictures, and converting with Word and Excel.</summary>
Public Class ConversionToolsTests

    ''' <summary>Draws the lines in large black letters on white, every other line indented.</summary>
    Private Shared Function Picture(ByVal path As String, ParamArray lines As String()) As String
        Using bmp As New Bitmap(640, 80 + 80 * lines.Length), g As Graphics = Graphics.FromImage(bmp), f As New Font(FontFamily.GenericSansSerif, 36)
            g.Clear(Color.White)
            For i As Integer = 0 To lines.Length - 1
                g.DrawString(lines(i), f, Brushes.Black, 30 + 40 * (i Mod 2), 40 + 80 * i)
            Next
            bmp.Save(path, Imaging.ImageFormat.Png)
        End Using
        Return path
    End Function

    Private Shared Function NewDocument(ByVal path As String, ByVal text As String, ParamArray tables As String()()) As String
        Dim doc As Word.Document = New Word.Application().Documents.Add()
        doc.Content.InsertAfter(text)
        For Each cells As String() In tables
            Dim t As Word.Table = doc.Tables.Add(doc.Content, cells.Length \ 2, 2)
            For i As Integer = 0 To cells.Length - 1
                t.Cell(i \ 2 + 1, i Mod 2 + 1).Range.Text = cells(i)
            Next
        Next
        doc.SaveAs2(path, If(path.EndsWith(".pdf"), Word.WdSaveFormat.wdFormatPDF, Word.WdSaveFormat.wdFormatDocumentDefault))
        Return path
    End Function

    Private Shared Function Opened(ByVal path As String) As Word.Document
        Return New Word.Application().Documents.Open(path)
    End Function

    <Fact>
    Public Sub RecognisesTheSelectedPictureIntoABoxBesideIt()
        Dim slide = TestHost.NewPresentation("Title").Slides(1)
        Dim pic = slide.Shapes.AddPicture(Picture(TempFolder() & "a.png", "Hello World Today"), MsoTriState.msoFalse, MsoTriState.msoTrue, 10, 100)
        pic.Select()
        Click(NewRibbon(), "Button1")
        Dim box = slide.Shapes(slide.Shapes.Count)
        Assert.Equal(MsoShapeType.msoTextBox, box.Type)
        Assert.Contains("world", box.TextFrame.TextRange.Text.ToLower())
        Assert.True(box.Left >= pic.Left + pic.Width)
    End Sub

    <Fact>
    Public Sub RecognitionWithoutAPictureSelectedIsRefused()
        Dim slide = TestHost.NewPresentation("Title").Slides(1)
        Dim count As Integer = slide.Shapes.Count
        slide.Shapes(1).Select()
        Using d As New DialogAnswerer()
            Click(NewRibbon(), "Button1")
            Assert.Equal({"提示: 请先选择一张图片！"}, d.Seen)
        End Using
        Assert.Equal(count, slide.Shapes.Count)
    End Sub

    <Fact>
    Public Sub PicturesGoIntoAWordDocumentOneAfterAnother()
        TestHost.NewPresentation("Title")
        Dim dir As String = TempFolder()
        FileDialog.QueueAnswer(Picture(dir & "a.png", "Hello World"), Picture(dir & "b.png", "Good Morning"))
        Click(NewRibbon(), "Button2")
        Dim text As String = Opened(dir & "a.docx").Content.Text.ToLower()
        Assert.InRange(text.IndexOf("hello"), 0, text.IndexOf("morning") - 1)
    End Sub

    <Fact>
    Public Sub TidyingJoinsBrokenLinesAndSetsOneFont()
        TestHost.NewPresentation("Title")
        Dim dir As String = TempFolder()
        FileDialog.QueueAnswer(Picture(dir & "a.png", "The quick brown fox", "jumps over the lazy", "", "Second part here"))
        Click(NewRibbon(), "Button3")
        Dim doc As Word.Document = Opened(dir & "a.docx")
        Assert.Equal(2, doc.Paragraphs.Count)
        Assert.Matches("(?i)fox jumps", doc.Paragraphs(1).Range.Text)
        Assert.Equal("微软雅黑", doc.Content.Font.Name)
    End Sub

    <Fact>
    Public Sub PdfBecomesAWordDocumentBesideIt()
        TestHost.NewPresentation("Title")
        Dim pdf As String = NewDocument(TempFolder() & "a.pdf", "From the PDF")
        FileDialog.QueueAnswer(pdf)
        Using d As New DialogAnswerer()
            Click(NewRibbon(), "Button4")
            Assert.Equal({"提示: 转换完成！"}, d.Seen)
        End Using
        Assert.Equal("From the PDF" & vbCr, Opened(IO.Path.ChangeExtension(pdf, ".docx")).Content.Text)
    End Sub

    <Fact>
    Public Sub SeveralWordDocumentsBecomePdfs()
        TestHost.NewPresentation("Title")
        Dim dir As String = TempFolder()
        FileDialog.QueueAnswer(NewDocument(dir & "a.docx", "First"), NewDocument(dir & "b.docx", "Second"))
        Using d As New DialogAnswerer()
            Click(NewRibbon(), "Button5")
        End Using
        Assert.Equal("First" & vbCr, Opened(dir & "a.pdf").Content.Text)
        Assert.Equal("Second" & vbCr, Opened(dir & "b.pdf").Content.Text)
    End Sub

    <Fact>
    Public Sub WordTablesGoIntoAWorkbookTableAfterTable()
        TestHost.NewPresentation("Title")
        Dim doc As String = NewDocument(TempFolder() & "a.docx", "Tables", {"姓名", "年龄", "张三", "20"}, {"x", "y"})
        FileDialog.QueueAnswer(doc)
        Click(NewRibbon(), "Button6")
        Dim sheet = New Microsoft.Office.Interop.Excel.Application().Workbooks.Open(IO.Path.ChangeExtension(doc, ".xlsx")).ActiveSheet
        Assert.Equal({"姓名", "年龄", "张三", "20", "", "x", "y"},
                     {sheet.Cells(1, 1).Text, sheet.Cells(1, 2).Text, sheet.Cells(2, 1).Text, sheet.Cells(2, 2).Text, sheet.Cells(3, 1).Text, sheet.Cells(4, 1).Text, sheet.Cells(4, 2).Text})
    End Sub

    <Fact>
    Public Sub WordDocumentWithoutTablesIsRefused()
        TestHost.NewPresentation("Title")
        Dim doc As String = NewDocument(TempFolder() & "a.docx", "No tables")
        FileDialog.QueueAnswer(doc)
        Using d As New DialogAnswerer()
            Click(NewRibbon(), "Button6")
            Assert.Equal({"提示: 文档中没有表格！"}, d.Seen)
        End Using
        Assert.False(IO.File.Exists(IO.Path.ChangeExtension(doc, ".xlsx")))
    End Sub

    <Fact>
    Public Sub CancelledPickersEndQuietly()
        TestHost.NewPresentation("Title")
        Using d As New DialogAnswerer()
            For Each b As String In {"Button2", "Button3", "Button4", "Button5", "Button6"}
                Click(NewRibbon(), b)
            Next
            Assert.Empty(d.Seen)
        End Using
    End Sub
End Class
