Imports Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports Word = Microsoft.Office.Interop.Word
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Globals2
Partial Friend Module PowerPointHost
    ''' <summary>The selected picture's text is recognised and put into a new text box to its right.</summary>
    Friend Sub 图片识别()
        Dim shp As PowerPoint.Shape
        Dim 图片文件 As String
        Dim 文字 As String
        With Application.ActiveWindow.Selection
            ' Only a picture selected as a shape counts; the first of the selection is read.
            If .Type <> PowerPoint.PpSelectionType.ppSelectionShapes OrElse .ShapeRange(1).Type <> MsoShapeType.msoPicture Then
                MsgBox("请先选择一张图片！", vbInformation, "提示")
                Exit Sub
            End If
            shp = .ShapeRange(1)
        End With
        图片文件 = IO.Path.GetTempPath() & "图片识别.png"
        shp.Export(图片文件, PowerPoint.PpShapeFormat.ppShapeFormatPNG)
        文字 = 识别文字(图片文件)
        IO.File.Delete(图片文件)
        ' The box starts 10 points right of the picture, at its top and of its size.
        With shp.Parent.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, shp.Left + shp.Width + 10, shp.Top, shp.Width, shp.Height)
            .TextFrame.TextRange.Text = 文字
        End With
    End Sub

    Friend Sub 图片转word()
        图片存为Word(False)
    End Sub

    Friend Sub 格式整理()
        图片存为Word(True)
    End Sub

    Friend Sub PDF转Word()
        Dim 文件们 As List(Of String) = 选择文件("选择要转换的PDF文件", "PDF文件", "*.pdf", True)
        If 文件们 Is Nothing Then Exit Sub
        转换文档(文件们, ".docx", Word.WdSaveFormat.wdFormatDocumentDefault)
    End Sub

    Friend Sub Word转PDF()
        Dim 文件们 As List(Of String) = 选择文件("选择要转换的Word文档", "Word文档", "*.doc; *.docx", True)
        If 文件们 Is Nothing Then Exit Sub
        转换文档(文件们, ".pdf", Word.WdSaveFormat.wdFormatPDF)
    End Sub

    ''' <summary>
    ''' The tables of the chosen Word document go into a new workbook, table after table with one
    ''' empty row between, saved beside the document as .xlsx.
    ''' </summary>
    Friend Sub word转Excel()
        Dim 新建Word As Boolean
        Dim 新建Excel As Boolean
        Dim oXL As Excel.Application
        Dim oSht As Excel.Worksheet
        Dim iRow As Integer
        Dim 内容 As String
        Dim 文件们 As List(Of String) = 选择文件("选择要转换的Word文档", "Word文档", "*.doc; *.docx", False)
        If 文件们 Is Nothing Then Exit Sub

        Dim wdApp As Word.Application = 取得程序("Word.Application", 新建Word)
        Dim 文档 As Word.Document = wdApp.Documents.Open(文件们(0), ConfirmConversions:=False)
        If 文档.Tables.Count = 0 Then
            MsgBox("文档中没有表格！", vbInformation, "提示")
        Else
            oXL = 取得程序("Excel.Application", 新建Excel)
            oXL.Workbooks.Add()
            oSht = oXL.ActiveSheet
            For Each tbl As Word.Table In 文档.Tables
                For r As Integer = 1 To tbl.Rows.Count
                    For c As Integer = 1 To tbl.Columns.Count
                        ' A cell's text ends in a paragraph mark and Chr(7), which are dropped.
                        内容 = tbl.Cell(r, c).Range.Text
                        oSht.Cells(iRow + r, c).Value = Strings.Left(内容, Len(内容) - 2)
                    Next
                Next
                iRow = iRow + tbl.Rows.Count + 1
            Next
            oXL.ActiveWorkbook.SaveAs(IO.Path.ChangeExtension(文件们(0), ".xlsx"))
            oXL.Visible = True
        End If
        文档.Close(False)
        If 新建Word Then wdApp.Quit()
    End Sub

    ''' <summary>
    ''' The chosen pictures are recognised into a new Word document, picture after picture, saved
    ''' beside the first picture as .docx; 整理 tidies each text first and sets one font throughout.
    ''' </summary>
    Private Sub 图片存为Word(ByVal 整理 As Boolean)
        Dim 新建 As Boolean
        Dim 文字 As String
        Dim 图片们 As List(Of String) = 选择文件("选择要识别的图片", "图片", "*.jpg; *.jpeg; *.png; *.bmp; *.tif; *.gif", True)
        If 图片们 Is Nothing Then Exit Sub

        Dim wdApp As Word.Application = 取得程序("Word.Application", 新建)
        Dim 文档 As Word.Document = wdApp.Documents.Add()
        For Each 图片 As String In 图片们
            文字 = 识别文字(图片)
            If 整理 Then 文字 = 整理文字(文字)
            ' Word starts a paragraph at each vbCr; the text of each picture ends with one mark.
            文字 = Replace(Replace(文字, vbCrLf, vbCr), vbLf, vbCr)
            文档.Content.InsertAfter(文字.TrimEnd(ControlChars.Cr))
            文档.Content.InsertParagraphAfter()
        Next
        If 整理 Then 文档.Content.Font.Name = "微软雅黑"
        文档.SaveAs2(IO.Path.ChangeExtension(图片们(0), ".docx"), Word.WdSaveFormat.wdFormatDocumentDefault)
        wdApp.Visible = True
    End Sub

    ''' <summary>Each file is opened in Word and saved beside itself with the new extension and format.</summary>
    Private Sub 转换文档(ByVal 文件们 As List(Of String), ByVal 扩展名 As String, ByVal 格式 As Word.WdSaveFormat)
        Dim 新建 As Boolean
        Dim wdApp As Word.Application = 取得程序("Word.Application", 新建)
        For Each 文件 As String In 文件们
            With wdApp.Documents.Open(文件, ConfirmConversions:=False)
                .SaveAs2(IO.Path.ChangeExtension(文件, 扩展名), 格式)
                .Close(False)
            End With
        Next
        If 新建 Then wdApp.Quit()
        MsgBox("转换完成！", vbInformation, "提示")
    End Sub

    ''' <summary>The files chosen in the file picker, or Nothing when it is cancelled.</summary>
    Private Function 选择文件(ByVal 标题 As String, ByVal 类型 As String, ByVal 扩展名 As String, ByVal 多选 As Boolean) As List(Of String)
        With Application.FileDialog(MsoFileDialogType.msoFileDialogFilePicker)
            .AllowMultiSelect = 多选
            .Title = 标题
            .Filters.Clear()
            .Filters.Add(类型, 扩展名, 1)
            If .Show <> -1 Then Return Nothing
            Return .SelectedItems.Cast(Of String)().ToList()
        End With
    End Function

    ''' <summary>
    ''' The running Word or Excel, as PPTToExcel reaches Excel: GetObject fails when none runs, and a
    ''' new one is started; 新建 records that, so the caller quits only what it started.
    ''' </summary>
    Private Function 取得程序(ByVal 名称 As String, ByRef 新建 As Boolean) As Object
        On Error Resume Next
        取得程序 = GetObject(, 名称)
        If Err.Number <> 0 Then
            On Error GoTo 0
            取得程序 = CreateObject(名称)
            新建 = True
        End If
    End Function

    ''' <summary>The text MODI recognises in the picture file.</summary>
    Private Function 识别文字(ByVal 图片 As String) As String
        Dim md As Object
        md = CreateObject("MODI.Document")
        md.Create(图片)
        md.OCR()
        Return md.Images(0).Layout.Text
    End Function

    ''' <summary>
    ''' The recognised text tidied: a blank line ends a paragraph and the lines within one are
    ''' joined; indents and runs of spaces go. Paragraphs are separated by vbCr.
    ''' </summary>
    Private Function 整理文字(ByVal 文字 As String) As String
        Dim 段落们 As New List(Of String)
        Dim 段落 As String = ""
        For Each 行 As String In Split(Replace(Replace(文字, vbCrLf, vbLf), vbCr, vbLf), vbLf)
            ' Tabs and full-width spaces count as spaces: a run becomes one space, and the indent
            ' at the start and spaces at the end go.
            行 = Trim(System.Text.RegularExpressions.Regex.Replace(行, "[ \t\u3000]+", " "))
            If 行 = "" Then
                If 段落 <> "" Then 段落们.Add(段落)
                段落 = ""
            ElseIf 段落 = "" Then
                段落 = 行
            ElseIf AscW(Strings.Right(段落, 1)) >= &H2E80 OrElse AscW(行) >= &H2E80 Then
                ' Chinese characters and punctuation (from U+2E80 on) join without a space.
                段落 = 段落 & 行
            Else
                段落 = 段落 & " " & 行
            End If
        Next
        If 段落 <> "" Then 段落们.Add(段落)
        Return Join(段落们.ToArray(), vbCr)
    End Function

End Module
End Namespace
