' Imports a Word document, already laid out with heading styles, into a new PowerPoint
' presentation, with one text slide per paragraph styled 标题 1. After a confirmation prompt it
' attaches to a running Word or starts one, lets the user pick a file, and checks the first three
' paragraph styles to choose an opening title slide. It then walks the remaining paragraphs in
' order. Each paragraph may paste a table or picture onto the current slide, start a new slide, or
' append text to that slide's placeholders. Every slide edit goes through the PowerPoint window's
' current selection, so each new slide is navigated to before it is filled, and Word is quit only
' if this routine started it.
Imports Microsoft.Office.Core
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports Office = Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Globals2

Namespace WordToSlides
Module WordSlideImporter
    Public Sub ImportWordAsSlides()
        Dim ss As New PPTJingLing.WordPickerDialog
        ss.ShowDialog()
        ' i holds how many leading paragraphs the opening slide consumed (1 or 2); b counts
        ' paragraphs in the loop so that those first i are skipped.
        Dim i As Byte
        Dim b As Integer
        Dim j As Integer
        Dim IsEquation As Boolean
        ' IsPicture stays True after a table has been pasted for a run of offset-4 paragraphs, so
        ' the rest of that run is skipped; j counts the tables used so far.
        Dim IsPicture As Boolean
        Dim KK As Integer
        Dim HH As Single, WW As Single
        Dim ok As MsgBoxResult = MsgBox("此方法适用于已编辑好了的Word演示文稿，是将Word文字直接输入到现有空白PPT中。" & vbCrLf & "但对多数普通用户而言，效果并不好，具体表现为字多排不下，图片溢出边界，格式错乱等，需要返工。" & vbCrLf & "如果需要，推荐使用第三方工具方法的" & ChrW(&H201C) & "Word" _
                                     & "→PPT(推荐)" & ChrW(&H201D) & "。" & vbCrLf & "确认是否继续", vbYesNo Or MsgBoxStyle.Question, "确认")
        If ok = vbNo Then Exit Sub
        ' Errors are ignored until On Error GoTo 0, so GetObject failing when no Word is running
        ' only sets Err.Number and leads to CreateObject.
        On Error Resume Next
        Dim wApp As Object
        ' bCreated records whether Word was started here, so only that Word is quit.
        Dim bCreated As Boolean
        wApp = GetObject(, "Word.Application")
        If Err.Number <> 0 Then
            wApp = CreateObject("Word.Application")
            bCreated = True
        End If
        Dim wDoc As Word.Document
        Dim wPara As Word.Paragraph
        Dim fCN As String, PicCN As String, PPCN As String, OPPT As String
        ' Placeholders are looked up by name, and the names differ by version: a Version of "11.0"
        ' gives 11 and the localized names, while 12 or later gives the English ones. fCN and
        ' PicCN are the title-slide title and subtitle; PPCN and OPPT are the title and body of
        ' text slides.
        If CDbl(PowerPointHost.Application.Version) < 12 Then
            fCN = "标题 1"
            PicCN = "标题 4"
            PPCN = "标题 1"
            OPPT = "标题 4"
        Else
            fCN = "Title"
            PicCN = "Subtitle"
            PPCN = "Title"
            OPPT = "Content Placeholder 2"
        End If
        On Error GoTo 0
        Dim wDia As Office.FileDialog
        wDia = PowerPointHost.Application.FileDialog(MsoFileDialogType.msoFileDialogFilePicker)
        Dim wFilename As String
        With wDia
            .AllowMultiSelect = False
            .Filters.Add("Word文件(.doc)", "*.docx;*.doc", 1)
            ' Show returns 0 on cancel, which leads only to quitting a Word started here.
            If .Show <> 0 Then
                wDoc = wApp.Documents.Open(.SelectedItems(1).ToString)
                ' The document must begin with a 标题 1 paragraph and have at least 4 paragraphs;
                ' otherwise it is closed unchanged.
                If wDoc.Paragraphs(1).Style.NameLocal <> "标题 1" Then
                    MsgBox("未发现标题，可能Word未编辑好，操作终止", vbInformation, "感谢支持")
                    wDoc.Close(False)
                    If bCreated Then wApp.Quit
                    Exit Sub
                ElseIf wDoc.Paragraphs.Count < 4 Then
                    MsgBox("内容太少，操作终止", vbInformation, "感谢支持")
                    wDoc.Close(False)
                    If bCreated Then wApp.Quit
                    Exit Sub
                Else
                    Dim NEW_PPT_APP As PPT.Presentation
                    ' msoTrue opens the presentation in a window, which becomes the ActiveWindow
                    ' and ActivePresentation used by every later call.
                    NEW_PPT_APP = PowerPointHost.Application.Presentations.Add(MsoTriState.msoTrue)

                    ' Paragraphs 1 to 3 styled 标题 1, 标题 4, 标题 1 give a title slide with a subtitle
                    ' (i = 2). Styled 标题 1, 标题 1, 标题 4, they give a title slide with the title
                    ' only (i = 1). Anything else aborts and closes the new presentation.
                    If wDoc.Paragraphs(1).Style.NameLocal = "标题 1" And wDoc.Paragraphs(2).Style.NameLocal = "标题 4" And wDoc.Paragraphs(3).Style.NameLocal = "标题 1" Then              '标题页
                        ' GotoSlide makes the added slide the one Selection.SlideRange refers to,
                        ' so the Shapes lookups below reach it.
                        PowerPointHost.Application.ActiveWindow.View.GotoSlide(PowerPointHost.Application.ActivePresentation.Slides.Add(1, PPT.PpSlideLayout.ppLayoutTitle).SlideIndex)
                        wFilename = wDoc.Paragraphs(1).Range.Text
                        ' The trailing carriage return of the Word paragraph is stripped, so
                        ' "Intro" & vbCr becomes "Intro".
                        PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(fCN).TextFrame.TextRange.Text = IIf(Right$(wFilename, 1) = vbCr, Left$(wFilename, Len(wFilename) - 1), wFilename)
                        wFilename = wDoc.Paragraphs(2).Range.Text
                        PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(PicCN).TextFrame.TextRange.Text = IIf(Right$(wFilename, 1) = vbCr, Left$(wFilename, Len(wFilename) - 1), wFilename)
                        i = 2

                    ElseIf wDoc.Paragraphs(1).Style.NameLocal = "标题 1" And wDoc.Paragraphs(2).Style.NameLocal = "标题 1" And wDoc.Paragraphs(3).Style.NameLocal = "标题 4" Then   '普通目录页
                        PowerPointHost.Application.ActiveWindow.View.GotoSlide(PowerPointHost.Application.ActivePresentation.Slides.Add(PowerPointHost.Application.ActivePresentation.Slides.Count + 1, PPT.PpSlideLayout.ppLayoutTitle).SlideIndex)
                        wFilename = wDoc.Paragraphs(1).Range.Text
                        PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(fCN).TextFrame.TextRange.Text = IIf(Right$(wFilename, 1) = vbCr, Left$(wFilename, Len(wFilename) - 1), wFilename)
                        i = 1
                    ElseIf wDoc.Paragraphs(1).Style.NameLocal = "标题 1" And wDoc.Paragraphs(2).Style.NameLocal <> "标题 4" And wDoc.Paragraphs(3).Style.NameLocal <> "标题 4" Then    '正文有目录页样式
                        MsgBox("未发现标题，可能已经制作过PPT，操作终止", vbInformation, "感谢支持")
                        wDoc.Saved = True
                        wDoc.Close(False)
                        If bCreated Then wApp.Quit
                        NEW_PPT_APP.Close()
                        Exit Sub
                    Else                                                                            '空白
                        MsgBox("未发现标题，可能已经制作过PPT，操作终止", vbInformation, "感谢支持")
                        wDoc.Saved = True
                        wDoc.Close(False)
                        If bCreated Then wApp.Quit
                        NEW_PPT_APP.Close()
                        Exit Sub

                    End If
                    ' A table or picture found in a paragraph lands on whichever slide is current
                    ' at that moment, before the paragraph's own style is handled.
                    For Each wPara In wDoc.Paragraphs
                        b = b + 1
                        If b > i Then
                            wPara.Range.Select
                            ' A paragraph whose selected range starts at offset 4 is handled as a
                            ' table.
                            If wApp.Selection.Start = 4 Then     '公式截图
                                IsEquation = True
                                ' Once the run's table is pasted, later paragraphs of the same run
                                ' jump to Line2 and skip style handling as well.
                                If IsEquation And IsPicture Then GoTo Line2
                                If IsPicture = False Then
                                    j = j + 1
                                    ' Runs are matched to the document's tables one to one in
                                    ' order, so the j-th run pastes the j-th table.
                                    wDoc.Tables(j).Select
                                    wDoc.ActiveWindow.Selection.CopyAsPicture
                                    PowerPointHost.Application.ActiveWindow.Selection.Unselect
                                    PowerPointHost.Application.ActiveWindow.View.Paste
                                    With PowerPointHost.Application.ActiveWindow.Selection.ShapeRange
                                        ' The table sits at top 250 when the body placeholder
                                        ' already holds 3 or more characters, and at 130 when it
                                        ' is nearly empty.
                                        .Top = IIf(Len(PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(OPPT).TextFrame.TextRange.Text) < 3, 130, 250)
                                        .Left = 80
                                        .Width = 500
                                        .Height = 250
                                    End With
                                    PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(OPPT).Width = 600
                                    IsPicture = True
                                End If

                            Else
                                ' The picture test reads the selection's field type as text: two
                                ' characters long, starting with character code 1 or 47. Any other
                                ' paragraph clears IsPicture, which ends a table run.
                                If Len(wApp.Selection.Fields.Type) = 2 And (Asc(Left(wApp.Selection.Fields.Type, 1)) = 1 Or Asc(Left(wApp.Selection.Fields.Type, 1)) = 47) Then  '图片
                                    wApp.Selection.CopyPicture(1, 1, 1)
                                    wApp.Selection.Select
                                    PowerPointHost.Application.ActiveWindow.Selection.Unselect
                                    PowerPointHost.Application.ActiveWindow.View.Paste
                                    With PowerPointHost.Application.ActiveWindow.Selection.ShapeRange
                                        .Top = 126
                                        ' The picture is placed in the right half of the slide, 10
                                        ' points past the middle.
                                        .Left = PowerPointHost.Application.ActivePresentation.PageSetup.SlideWidth / 2 + 10
                                        HH = .Height
                                        WW = .Width
                                        ' The height is set to 320 and the width rescaled to keep
                                        ' the aspect ratio, then capped. For example, a 200×100
                                        ' original becomes 640×320, which is over 300 wide, so it
                                        ' ends at 290×145.
                                        .Height = 320
                                        If PowerPointHost.Application.Version * 1 < 12 Then .Width = 320 * (WW / HH)
                                        .Width = 320 * (WW / HH)
                                        HH = .Height
                                        WW = .Width
                                        If .Width > 300 Then
                                            .Width = 290
                                            .Height = 290 * (HH / WW)

                                        End If
                                    End With
                                    ' The body placeholder is halved in width from its top-left
                                    ' corner so its text stays to the left of the picture.
                                    PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(OPPT).ScaleWidth(0.5, MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                                    IsPicture = False
                                Else
                                    IsPicture = False
                                End If
                            End If
                            ' A 标题 1 paragraph always appends a new text-layout slide, and later
                            ' paragraphs fill that slide until the next 标题 1.
                            If wPara.Style.NameLocal = "标题 1" Then          '新幻灯片必包含题目
                                PowerPointHost.Application.ActiveWindow.View.GotoSlide(PowerPointHost.Application.ActivePresentation.Slides.Add(PowerPointHost.Application.ActivePresentation.Slides.Count + 1, PPT.PpSlideLayout.ppLayoutText).SlideIndex)
                                PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(PPCN).TextFrame.TextRange.Text = IIf(Right$(wPara.Range.Text, 1) = vbCr, Left$(wPara.Range.Text, Len(wPara.Range.Text) - 1), wPara.Range.Text)
                            ElseIf wPara.Style.NameLocal = "标题 4" Then
                                ' 标题 4 text is appended to the body with bullets hidden on all
                                ' paragraphs, since (-1, -1) spans the whole range, and it is set
                                ' in 32-point type.
                                With PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(OPPT).TextFrame.TextRange
                                    .Paragraphs(-1, -1).ParagraphFormat.Bullet.Visible = False
                                    ' When the body already has several paragraphs, the text is
                                    ' inserted at an empty selection just past the end, and the
                                    ' last paragraph of the inserted range is resized.
                                    If .Paragraphs(-1, -1).Count > 1 Then                         '第一段标题段内分段
                                        KK = Len(.Text)
                                        .Characters(KK + 1, 0).Select        '只能选中空内容
                                        With PowerPointHost.Application.ActiveWindow.Selection.TextRange
                                            .Text = wPara.Range.Text
                                            .Paragraphs(.Paragraphs(-1, -1).Count, 1).Font.Size = 32
                                        End With

                                    Else
                                        ' The appended text keeps Word's trailing return, so the
                                        ' font size goes to the paragraph before the last one
                                        ' counted.
                                        PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(OPPT).TextFrame.TextRange.Text = PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(OPPT).TextFrame.TextRange.Text & wPara.Range.Text
                                        PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(OPPT).TextFrame.TextRange.Paragraphs(PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(OPPT).TextFrame.TextRange.Paragraphs(-1, -1).Count - 1, 1).Font.Size = 32
                                    End If
                                End With
                            ElseIf wPara.Style.NameLocal = "标题 5" Then                 '副标题
                                ' 标题 5 text goes to the second shape by index, after a fixed
                                ' phrase, and its last paragraph is set to 28 points.
                                With PowerPointHost.Application.ActiveWindow.Selection.SlideRange.Shapes(2).TextFrame.TextRange
                                    .Paragraphs(-1, -1).ParagraphFormat.Bullet.Visible = False
                                    KK = Len(.Text)
                                    .Characters(KK, 1).Select
                                    .Text = .Text & "，103个幻灯片应用要点及30秒视频快速提升点" & wPara.Range.Text
                                    .Paragraphs(.Paragraphs(-1, -1).Count, 1).Font.Size = 28

                                End With
                            End If
                        End If
Line2:
                    Next
                    PowerPointHost.Application.ActiveWindow.Selection.Unselect
                    ' Setting Saved = True together with Close(False) closes the document without
                    ' a save prompt.
                    wDoc.Saved = True
                    wDoc.Close(False)
                    ' A Word instance that was already running before the import stays open.
                    If bCreated Then wApp.Quit
                    ' The host then finishes the conversion, and slide 1 is selected.
                    PowerPointHost.FinishConversion()
                    PowerPointHost.Application.ActivePresentation.Slides(1).Select
                End If
            Else
                If bCreated Then wApp.Quit
                Exit Sub
            End If
        End With
    End Sub
End Module
End Namespace
