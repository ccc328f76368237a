Imports Microsoft.Office.Interop

Namespace PPTJingLing
Module Module1
  Public Paths As String
  ''' <summary>
  ''' Bound once to the host PowerPoint application. Every routine here works on its active window
  ''' and presentation.
  ''' </summary>
  Public app As PowerPoint.Application = Globals.ThisAddIn.Application
  Public Sub zhitis()
    ' Holding Ctrl while starting a command opens its help page instead of running it.
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/01TongyiZhiTi.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    ' The command runs only when the value Paths2 under HKCU\Software\Microsoft\PPTMiMi reads
    ' lanvetecPPT; otherwise it ends without a message. The blll and CNTBl checks that follow stop
    ' it with QQQQQ or WeiZC.
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim f As New Zhiti
    f.Show()
  End Sub
  Public Sub shuiyin()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/02ShuiYing.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    ' From here on every error is ignored. Deleting a 水印 shape that does not exist yet is
    ' harmless, but a failed step also does not stop the steps after it.
    On Error Resume Next
    ' There are three paths: WPS (detected by "WPS" in the install path), PowerPoint below version
    ' 12 with slide and title masters, and later versions, where the watermark goes on custom
    ' layout 2 only.
    If InStr(app.Path, "WPS") > 0 Then
      If MsgBox("您要插入文字水印还是图片水印?" & vbCr & "点是：文字水印" & vbCr & "点否：图片水印", vbYesNo, "确定生成水印的方式") = vbYes Then
        Dim Text1 As String = InputBox("请指定要显示为水印的字符，通常是姓名、公司名称或者试用版、机密等等字符", "请指定水印字符", "对,我就是水印")
        If Text1 = "" Then Exit Sub
        ' Text over 18 characters is refused and nothing is changed.
        If Len(Text1) > 18 Then
          MsgBox("不宜大于18字", vbInformation)
          Exit Sub
        End If
        ' ViewType 2 is the slide-master view. The master must be shown for Select and for the
        ' Selection calls that follow.
        app.ActiveWindow.ViewType = 2
        With app.ActivePresentation.SlideMaster
          ' Removing the old shape first keeps at most one 水印 on the master.
          .Shapes("水印").Delete()
          .Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, 496.125, 428.75, 181.375, 28.875).Select()
          ' The name 水印 is how shanchu and later runs find the watermark; it must stay identical
          ' in every branch.
          app.ActiveWindow.Selection.ShapeRange.Name = "水印"
          With app.ActiveWindow.Selection.TextRange
            .Text = Text1
            With .Font
              .NameFarEast = "黑体"
              .Size = 25
            End With
          End With
          app.ActiveWindow.Selection.TextRange.Font.Color.RGB = RGB(150, 150, 150)
        End With
        app.ActivePresentation.AddTitleMaster()
        ' Passing through view 8 (title master) and then 9 (normal) leaves the user in normal
        ' view.
        app.ActiveWindow.ViewType = 8
        app.ActiveWindow.ViewType = 9
        Exit Sub
      End If
      Dim dl As Microsoft.Office.Core.FileDialog = app.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFilePicker)
      dl.Filters.Add("图片文件", "*.jpg;*.bmp;*.gif;*.png", 1)
      If dl.Show Then
        app.ActiveWindow.ViewType = 2
        Dim zp As System.Drawing.Image = System.Drawing.Image.FromFile(dl.SelectedItems(1))
        Dim w As Double = zp.Width
        Dim h As Double = zp.Height
        zp.Dispose()
        With app.ActivePresentation.SlideMaster
          .Shapes("水印").Delete()
          ' The picture is inserted at its pixel size, then resized and moved below.
          .Shapes.AddPicture(dl.SelectedItems(1), Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue, 790, 400, w, h).Select()
          app.ActiveWindow.Selection.ShapeRange.Name = "水印"
          With app.ActiveWindow.Selection.ShapeRange
            .Width = 140
            ' Example: a 400×300 picture gets width 140 and height 150 × 300 / 400 = 112.5.
            .Height = 150 * h / w
            ' The position is anchored to the right edge: on a 720-point-wide slide the left edge
            ' lands at 500.
            .Left = app.ActivePresentation.PageSetup.SlideWidth - 220
            ' Pictures more than 1.2 times as tall as wide sit higher (top 320) than others (380).
            .Top = IIf(h > w * 1.2, 320, 380)
          End With
        End With
        app.ActivePresentation.AddTitleMaster()
        ' The title master is added if missing and cleared of 水印, so title slides carry no picture
        ' watermark.
        With app.ActivePresentation.TitleMaster
          .Shapes("水印").Delete()
        End With
        app.ActiveWindow.ViewType = 8
        app.ActiveWindow.ViewType = 9
      Else
        Exit Sub
      End If
    Else
      ' Version is text such as "11.0"; multiplying by 1 turns it into a number.
      If app.Version * 1 < 12 Then
        If MsgBox("您要插入文字水印还是图片水印?" & vbCr & "点是：文字水印" & vbCr & "点否：图片水印", vbYesNo, "确定生成水印的方式") = vbYes Then
          Dim Text1 As String = InputBox("请指定要显示为水印的字符，通常是姓名、公司名称或者试用版、机密等等字符", "请指定水印字符", "对,我就是水印")
          If Text1 = "" Then Exit Sub
          If Len(Text1) > 18 Then
            MsgBox("不宜大于18字", vbInformation)
            Exit Sub
          End If
          app.ActiveWindow.ViewType = 2
          With app.ActivePresentation.SlideMaster
            .Shapes("水印").Delete()
            .Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, 496.125, 428.75, 181.375, 28.875).Select()
            app.ActiveWindow.Selection.ShapeRange.Name = "水印"
            With app.ActiveWindow.Selection.TextRange
              .Text = Text1
              With .Font
                .NameFarEast = "黑体"
                .Size = 25
              End With
            End With
            app.ActiveWindow.Selection.TextRange.Font.Color.RGB = RGB(150, 150, 150)
          End With
          app.ActivePresentation.AddTitleMaster()
          With app.ActivePresentation.TitleMaster
            .Shapes("水印").Delete()
          End With
          app.ActiveWindow.ViewType = 8
          app.ActiveWindow.ViewType = 9
        Else
          Dim dl As Microsoft.Office.Core.FileDialog = app.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFilePicker)
          dl.Filters.Add("图片文件", "*.jpg;*.bmp;*.gif;*.png", 1)
          If dl.Show Then
            app.ActiveWindow.ViewType = 2
            Dim zp As System.Drawing.Image = System.Drawing.Image.FromFile(dl.SelectedItems(1))
            Dim w As Double = zp.Width
            Dim h As Double = zp.Height
            zp.Dispose()
            With app.ActivePresentation.SlideMaster
              .Shapes("水印").Delete()
              .Shapes.AddPicture(dl.SelectedItems(1), Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue, 790, 400, w, h).Select()
              app.ActiveWindow.Selection.ShapeRange.Name = "水印"
              With app.ActiveWindow.Selection.ShapeRange
                .Width = 140
                .Height = 150 * h / w
                .Left = app.ActivePresentation.PageSetup.SlideWidth - 220
                .Top = IIf(h > w * 1.2, 320, 380)
              End With
            End With
            app.ActivePresentation.AddTitleMaster()
            With app.ActivePresentation.TitleMaster
              .Shapes("水印").Delete()
            End With
            app.ActiveWindow.ViewType = 8
            app.ActiveWindow.ViewType = 9
          Else
            Exit Sub
          End If
        End If
      Else
        If MsgBox("您要插入文字水印还是图片水印?" & vbCr & "点是：文字水印" & vbCr & "点否：图片水印", vbYesNo, "确定生成水印的方式") = vbYes Then
          Dim Text1 As String = InputBox("请指定要显示为水印的字符，通常是姓名、公司名称或者试用版、机密等等字符", "请指定水印字符", "对,我就是水印")
          If Text1 = "" Then Exit Sub
          If Len(Text1) > 18 Then
            MsgBox("不宜大于18字", vbInformation)
            Exit Sub
          End If
          app.ActiveWindow.ViewType = 2
          Dim bll As PowerPoint.CustomLayout
          ' Only the layout with index 2 gets the watermark, so only slides using that layout show
          ' it.
          For Each bll In app.ActivePresentation.SlideMaster.CustomLayouts
            If bll.Index = 2 Then
              bll.Select()
              With bll
                .Shapes("水印").Delete()
                .Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, 496.125, 428.75, 181.375, 28.875).Select()
                app.ActiveWindow.Selection.ShapeRange.Name = "水印"
                With app.ActiveWindow.Selection.TextRange
                  .Text = Text1
                  With .Font
                    .NameFarEast = "黑体"
                    .Size = 25
                  End With
                End With
                app.ActiveWindow.Selection.TextRange.Font.Color.RGB = RGB(150, 150, 150)
              End With
              Exit For
            End If
          Next
          ' Switching to view 1 and then 9 leaves the master view.
          app.ActiveWindow.ViewType = 1
          app.ActiveWindow.ViewType = 9
        Else
          Dim dl As Microsoft.Office.Core.FileDialog = app.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFilePicker)
          dl.Filters.Add("图片文件", "*.jpg;*.bmp;*.gif;*.png", 1)
          If dl.Show Then
            app.ActiveWindow.ViewType = 2
            Dim zp As System.Drawing.Image = System.Drawing.Image.FromFile(dl.SelectedItems(1))
            Dim w As Double = zp.Width
            Dim h As Double = zp.Height
            zp.Dispose()
            Dim bll As PowerPoint.CustomLayout
            For Each bll In app.ActivePresentation.SlideMaster.CustomLayouts
              If bll.Index = 2 Then
                bll.Select()
                With bll
                  .Shapes("水印").Delete()
                  .Shapes.AddPicture(dl.SelectedItems(1), Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue, 790, 400, w, h).Select()
                  app.ActiveWindow.Selection.ShapeRange.Name = "水印"
                  With app.ActiveWindow.Selection.ShapeRange
                    .Width = 140
                    .Height = 150 * h / w
                    .Left = app.ActivePresentation.PageSetup.SlideWidth - 220
                    .Top = IIf(h > w * 1.2, 320, 380)
                  End With
                End With
                Exit For
              End If
            Next
            app.ActiveWindow.ViewType = 1
            app.ActiveWindow.ViewType = 9
          Else
            Exit Sub
          End If
        End If
      End If
    End If
  End Sub
  Public Sub shanchu()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/02ShuiYing.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    ' Removal mirrors shuiyin: the master and title master below version 12 or under WPS, custom
    ' layout 2 otherwise. The WPS branch skips the registry and blll checks.
    If InStr(app.Path, "WPS") = 0 Then
      On Error Resume Next
      If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
      If blll = False Then
        MsgBox(ww, vbInformation, "友情提示")
        Exit Sub
      End If
      If app.Version * 1 < 12 Then
        app.ActiveWindow.ViewType = 2
        app.ActivePresentation.SlideMaster.Shapes("水印").Delete()
        app.ActivePresentation.TitleMaster.Shapes("水印").Delete()
        app.ActiveWindow.ViewType = 9
      Else
        Dim bll As PowerPoint.CustomLayout
        For Each bll In app.ActivePresentation.SlideMaster.CustomLayouts
          If bll.Index = 2 Then
            bll.Select()
            bll.Shapes("水印").Delete()
            Exit For
          End If
        Next
        app.ActiveWindow.ViewType = 1
        app.ActiveWindow.ViewType = 9
      End If
    Else
      app.ActiveWindow.ViewType = 2
      app.ActivePresentation.SlideMaster.Shapes("水印").Delete()
      app.ActiveWindow.ViewType = 9
    End If
  End Sub
  Public Sub daojishis()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/03DaoJiShi.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim f As New DaoJiShi
    f.Show()
  End Sub
  Public Sub wordss()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/04WORDTOPPT.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim pptm As PowerPoint.Presentation, d As Byte, q As New WORDToPPTFm
    q.ShowDialog()
    Dim str As MsgBoxResult = MsgBox("已经将WORD文档按窗体中的说明设置好样式吗？", vbQuestion + vbYesNo, "确认样式")
    If str = vbNo Then Exit Sub
    On Error Resume Next
    Dim ni As Object, docc As Word.Document, paragraph As Word.Paragraph, a As Integer, tu As Integer, cc As Integer, ff As String, T1 As String, T3 As String, TC As String, 表格3 As Boolean, 无表格 As Boolean
    ' A running Word instance is reused when there is one; otherwise GetObject fails and a new
    ' instance is created. ni.Quit closes Word only when it was created here.
    ni = GetObject(, "word.Application")
    Dim bCreated As Boolean = Err.Number <> 0
    If bCreated Then ni = CreateObject("word.Application")
    ' These are the placeholder names of the default layouts. T1 and T3 are the cover's title and
    ' subtitle; ff and TC are the title and body on content slides.
    If app.Version < 12 Then
      T1 = "Rectangle 2"
      T3 = "Rectangle 3"
      ff = "Rectangle 2"
      TC = "Rectangle 3"
    Else
      T1 = "Title 1"
      T3 = "Subtitle 2"
      ff = "Title 1"
      TC = "Text Placeholder 2"
    End If
    On Error GoTo 0
    Dim p As Microsoft.Office.Core.FileDialog = app.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFilePicker)
    p.AllowMultiSelect = False
    p.Filters.Add("word文件", "*.doc;*.docx", 1)
    If p.Show Then
      docc = ni.Documents.Open(p.SelectedItems(1).ToString)
      ' Styles are matched by their local names, so the document must use the Chinese built-in
      ' heading names.
      If docc.Paragraphs(1).Style.NameLocal <> "标题 1" Then
        MsgBox("请将Word文件排版完成再导入到PPT" & vbCr & vbCr & "页标题用【标题 1】" & vbCr & "正文小标题用【标题2】" & vbCr & "正文用【标题3】" & vbCr & "图片必须用【标题3】", vbInformation, "友情提示")
        docc.Close(False)
        If bCreated Then ni.Quit
        Exit Sub
      End If
      If docc.Paragraphs.Count < 4 Then
        MsgBox("WORD文档内容太少", vbInformation, "友情提示")
        docc.Close(False)
        If bCreated Then ni.Quit
        Exit Sub
      End If
      pptm = app.Presentations.Add(-1)
      ' Heading 1, 2, 1 makes a cover with title and subtitle and consumes two paragraphs (d = 2).
      ' Heading 1, 1, 2 makes a cover with a title only and consumes one. Any other start closes
      ' the document, Word and the new presentation.
      If docc.Paragraphs(1).Style.NameLocal = "标题 1" And docc.Paragraphs(2).Style.NameLocal = "标题 2" And docc.Paragraphs(3).Style.NameLocal = "标题 1" Then
        app.ActiveWindow.View.GotoSlide(app.ActivePresentation.Slides.Add(1, 1).SlideIndex)
        Dim bt As String
        bt = docc.Paragraphs(1).Range.Text
        ' Word paragraph text ends with Chr(13). It is cut off so the title has no trailing break.
        app.ActiveWindow.Selection.SlideRange.Shapes(T1).TextFrame.TextRange.Text = IIf(Right(bt, 1) = Chr(13), Left(bt, Len(bt) - 1), bt)
        Dim stb As String
        stb = docc.Paragraphs(2).Range.Text
        app.ActiveWindow.Selection.SlideRange.Shapes(T3).TextFrame.TextRange.Text = IIf(Right(stb, 1) = Chr(13), Left(stb, Len(stb) - 1), stb)
        d = 2
      ElseIf docc.Paragraphs(1).Style.NameLocal = "标题 1" And docc.Paragraphs(2).Style.NameLocal = "标题 1" And docc.Paragraphs(3).Style.NameLocal = "标题 2" Then
        app.ActiveWindow.View.GotoSlide(app.ActivePresentation.Slides.Add(app.ActivePresentation.Slides.Count + 1, 1).SlideIndex)
        Dim bt As String
        bt = docc.Paragraphs(1).Range.Text
        app.ActiveWindow.Selection.SlideRange.Shapes(T1).TextFrame.TextRange.Text = IIf(Right(bt, 1) = Chr(13), Left(bt, Len(bt) - 1), bt)
        d = 1
      ElseIf docc.Paragraphs(1).Style.NameLocal = "标题 1" And docc.Paragraphs(2).Style.NameLocal <> "标题 2" And docc.Paragraphs(3).Style.NameLocal <> "标题 2" Then
        MsgBox("请在WORD文挡中指定PPT的名字和作者信息，即首页的标题和副标题", vbInformation, "友情提示")
        docc.Saved = True
        docc.Close(False)
        If bCreated Then ni.Quit
        pptm.Close
        Exit Sub
      Else
        MsgBox("请在WORD文挡中指定PPT的名字和作者信息，即首页的标题和副标题", vbInformation, "友情提示")
        docc.Saved = True
        docc.Close(False)
        If bCreated Then ni.Quit
        pptm.Close
        Exit Sub
      End If
      For Each paragraph In docc.Paragraphs
        a = a + 1
        ' The first d paragraphs are already on the cover slide.
        If a <= d Then GoTo 比我还勤劳
        paragraph.Range.Select()
        ' A paragraph with selection type 4 counts as table content. The first such paragraph of a
        ' run pastes the next table, counted by tu, as a picture. 表格3 stays True for the rest of
        ' the run so each table is pasted once.
        If ni.selection.type = 4 Then
          无表格 = True
          If 表格3 And 无表格 Then
            GoTo 比我还勤劳
          ElseIf 表格3 = False And 无表格 Then
            tu = tu + 1
            docc.Tables(tu).Select()
            docc.ActiveWindow.Selection.CopyAsPicture
            ' Clearing the PowerPoint selection makes Paste land on the slide, and the pasted
            ' shape becomes the selection that the With block sizes.
            app.ActiveWindow.Selection.Unselect()
            app.ActiveWindow.View.Paste()
            With app.ActiveWindow.Selection.ShapeRange
              ' The table goes lower (250) when the body already holds 3 or more characters,
              ' otherwise near the top (130).
              .Top = IIf(Len(app.ActiveWindow.Selection.SlideRange.Shapes(TC).TextFrame.TextRange.Text) < 3, 130, 250)
              .Left = 80
              .Width = 500
              .Height = 250
            End With
            app.ActiveWindow.Selection.SlideRange.Shapes(TC).Width = 600
            表格3 = True
          End If
        ElseIf Len(ni.selection.Range.Text) = 2 And (Asc(Left(ni.selection.Range.Text, 1)) = 1 Or Asc(Left(ni.selection.Range.Text, 1)) = 47) Then
          ' A two-character paragraph starting with code 1 or 47 is treated as a picture.
          ' Shrinking the selection by one character drops the paragraph mark, so only the picture
          ' is copied.
          ni.selection.MoveLeft(Unit:=1, count:=1, Extend:=1)
          ni.selection.CopyAsPicture
          app.ActiveWindow.Selection.Unselect()
          app.ActiveWindow.View.Paste()
          With app.ActiveWindow.Selection.ShapeRange
            .Top = 126
            .Left = app.ActivePresentation.PageSetup.SlideWidth / 2 + 10
            ' Here w holds the height and h the width. Example: a pasted 400×200 picture becomes
            ' height 320 and width 640. It is then capped to width 290 and height 290 × 320 / 640
            ' = 145.
            Dim w As Single = .Height
            Dim h As Single = .Width
            .Height = 320
            If app.Version * 1 < 12 Then
              .Width = 320 * (h / w)
            End If
            .Width = 320 * (h / w)
            w = .Height
            h = .Width
            If .Width > 300 Then
              .Width = 290
              .Height = 290 * (w / h)
            End If
          End With
          ' The body placeholder is halved in width, so its text sits left of the picture placed
          ' just right of the slide's middle.
          app.ActiveWindow.Selection.SlideRange.Shapes(TC).ScaleWidth(0.5, 0, 0)
          表格3 = False
        Else
          表格3 = False
        End If
        ' Each Heading 1 starts a new slide on layout 2 and fills its title.
        If paragraph.Style.NameLocal = "标题 1" Then
          app.ActiveWindow.View.GotoSlide(app.ActivePresentation.Slides.Add(app.ActivePresentation.Slides.Count + 1, 2).SlideIndex)
          app.ActiveWindow.Selection.SlideRange.Shapes(ff).TextFrame.TextRange.Text = IIf(Right(paragraph.Range.Text, 1) = Chr(13), Left(paragraph.Range.Text, Len(paragraph.Range.Text) - 1), paragraph.Range.Text)
        ElseIf paragraph.Style.NameLocal = "标题 2" Then
          With app.ActiveWindow.Selection.SlideRange.Shapes(TC).TextFrame.TextRange
            ' Paragraphs(-1) is the whole body text; bullets are hidden on all of it.
            .Paragraphs(-1).ParagraphFormat.Bullet.Visible = 0
            If .Paragraphs(-1).Count > 1 Then
              cc = .Characters(-1).Count
              ' Selecting a zero-length range after the last character inserts at the end of the
              ' body.
              .Characters(cc + 1, 0).Select()
              With app.ActiveWindow.Selection.TextRange
                ' The Word text keeps its Chr(13), which ends the paragraph in PowerPoint, so the
                ' next heading starts a new one.
                .Text = paragraph.Range.Text
                .Paragraphs(.Paragraphs(-1).Count, 1).Font.Size = 32
              End With
            Else
              app.ActiveWindow.Selection.SlideRange.Shapes(TC).TextFrame.TextRange.Text = app.ActiveWindow.Selection.SlideRange.Shapes(TC).TextFrame.TextRange.Text & paragraph.Range.Text
              app.ActiveWindow.Selection.SlideRange.Shapes(TC).TextFrame.TextRange.Paragraphs(app.ActiveWindow.Selection.SlideRange.Shapes(TC).TextFrame.TextRange.Paragraphs(-1).Count - 1, 1).Font.Size = 32
            End If
          End With
        ElseIf paragraph.Style.NameLocal = "标题 3" Then
          With app.ActiveWindow.Selection.SlideRange.Shapes(TC).TextFrame.TextRange
            .Paragraphs(-1).ParagraphFormat.Bullet.Visible = 0
            cc = .Characters(-1).Count
            .Characters(cc + 1, 0).Select()
            With app.ActiveWindow.Selection.TextRange
              ' Heading 3 text is indented by a tab and set at 28 points, against 32 for Heading
              ' 2.
              .Text = Chr(9) & paragraph.Range.Text
              .Paragraphs(.Paragraphs(-1).Count, 1).Font.Size = 28
            End With
          End With
        End If
比我还勤劳:
      Next
      ' After the build, every slide after the cover is checked for too much text, and the user is
      ' asked about each split.
      app.ActiveWindow.Selection.Unselect()
      docc.Saved = True
      docc.Close(False)
      If bCreated Then ni.Quit
      拆分文字过多的页面()
      app.ActivePresentation.Slides(1).Select()
    Else
      If bCreated Then ni.Quit
      Exit Sub
    End If
  End Sub
  Public Sub 拆分文字过多的页面()
    Dim c As Integer
    Dim P As Integer
    Dim ff As String, cc As String
    If app.Version < 12 Then
      cc = "Rectangle 3"
      ff = "Rectangle 2"
    Else
      cc = "Text Placeholder 2"
      ff = "Title 1"
    End If
    app.ActiveWindow.Selection.Unselect()
    Dim dd As PowerPoint.Slide
    For Each dd In app.ActivePresentation.Slides
      c = c + 1
      ' Slide 1 is the cover and is never split.
      If c > 1 Then
        ' Any error on a slide, such as a missing shape named cc or ff, jumps to arif and leaves
        ' that slide as it is.
        On Error GoTo arif
        Dim kk As PowerPoint.TextRange
        kk = dd.Shapes(cc).TextFrame.TextRange
        If kk.Paragraphs(-1).Count > 1 Then
          ' A split is offered only when the body holds more than 300 characters. The branches
          ' then look for the smallest n from 1 to 4 whose first n paragraphs exceed 200
          ' characters. Example: 5 paragraphs, 350 characters, first paragraph 80 and first two
          ' 220 gives n = 2, so the original keeps paragraphs 1–2 and the copy keeps 3–5. If four
          ' paragraphs still stay at or under 200, nothing is offered.
          If kk.Length > 300 And Len(kk.Paragraphs(1, -1).Text) > 200 Then
            dd.Select()
            If MsgBox("第" & dd.SlideIndex & "页 【" & dd.Shapes(ff).TextFrame.TextRange.Text & "】 " & "的字符大于300字，需要拆分分两页吗？", vbYesNo + vbQuestion) = vbYes Then
              dd.Duplicate()
              ' Paragraphs are deleted from the last one down so the indices of those still to be
              ' deleted do not shift. The original slide keeps only paragraph 1, and the copy
              ' right after it keeps the rest.
              For P = kk.Paragraphs(-1).Count To 2 Step -1
                kk.Paragraphs(P, -1).Delete()
              Next
              dd.Shapes(ff).TextFrame.TextRange.Text = dd.Shapes(ff).TextFrame.TextRange.Text & "-(1)"
              app.ActivePresentation.Slides(dd.SlideIndex + 1).Shapes(cc).TextFrame.TextRange.Paragraphs(1, -1).Delete()
              app.ActivePresentation.Slides(dd.SlideIndex + 1).Shapes(ff).TextFrame.TextRange.Text = app.ActivePresentation.Slides(dd.SlideIndex + 1).Shapes(ff).TextFrame.TextRange.Text & "-(2)"
            End If
          ElseIf kk.Paragraphs(-1).Count > 2 And kk.Length > 300 And Len(kk.Paragraphs(1, -1).Text) + Len(kk.Paragraphs(2, -1).Text) > 200 Then
            dd.Select()
            If MsgBox("第" & dd.SlideIndex & "页 【" & dd.Shapes(ff).TextFrame.TextRange.Text & "】 " & "的字符大于300字，需要拆分分两页吗？", vbYesNo + vbQuestion) = vbYes Then
              dd.Duplicate()
              For P = kk.Paragraphs(-1).Count To 3 Step -1
                kk.Paragraphs(P, -1).Delete()
              Next
              dd.Shapes(ff).TextFrame.TextRange.Text = dd.Shapes(ff).TextFrame.TextRange.Text & "-(1)"
              With app.ActivePresentation.Slides(dd.SlideIndex + 1)
                .Shapes(ff).TextFrame.TextRange.Text = .Shapes(ff).TextFrame.TextRange.Text & "-(2)"
                ' The copy drops its first two paragraphs, highest index first, and keeps
                ' paragraph 3 onward.
                .Shapes(cc).TextFrame.TextRange.Paragraphs(2, -1).Delete()
                .Shapes(cc).TextFrame.TextRange.Paragraphs(1, -1).Delete()
              End With
            End If
          ElseIf kk.Paragraphs(-1).Count > 3 And kk.Length > 300 And Len(kk.Paragraphs(1, -1).Text) + Len(kk.Paragraphs(2, -1).Text) + Len(kk.Paragraphs(3, -1).Text) > 200 Then
            dd.Select()
            If MsgBox("第" & dd.SlideIndex & "页 【" & dd.Shapes(ff).TextFrame.TextRange.Text & "】 " & "的字符大于300字，需要拆分分两页吗？", vbYesNo + vbQuestion) = vbYes Then
              dd.Duplicate()
              For P = kk.Paragraphs(-1).Count To 4 Step -1
                kk.Paragraphs(P, -1).Delete()
              Next
              dd.Shapes(ff).TextFrame.TextRange.Text = dd.Shapes(ff).TextFrame.TextRange.Text & "-(1)"
              With app.ActivePresentation.Slides(dd.SlideIndex + 1)
                .Shapes(ff).TextFrame.TextRange.Text = .Shapes(ff).TextFrame.TextRange.Text & "-(2)"
                .Shapes(cc).TextFrame.TextRange.Paragraphs(3, -1).Delete()
                .Shapes(cc).TextFrame.TextRange.Paragraphs(2, -1).Delete()
                .Shapes(cc).TextFrame.TextRange.Paragraphs(1, -1).Delete()
              End With
            End If
          ElseIf kk.Paragraphs(-1).Count > 4 And kk.Length > 300 And Len(kk.Paragraphs(1, -1).Text) + Len(kk.Paragraphs(2, -1).Text) + Len(kk.Paragraphs(3, -1).Text) + Len(kk.Paragraphs(4, -1).Text) > 200 Then
            dd.Select()
            If MsgBox("第" & dd.SlideIndex & "页 【" & dd.Shapes(ff).TextFrame.TextRange.Text & "】 " & "的字符大于300字，需要拆分分两页吗？", vbYesNo + vbQuestion) = vbYes Then
              dd.Duplicate()
              For P = kk.Paragraphs(-1).Count To 5 Step -1
                kk.Paragraphs(P, -1).Delete()
              Next
              dd.Shapes(ff).TextFrame.TextRange.Text = dd.Shapes(ff).TextFrame.TextRange.Text & "-(1)"
              With app.ActivePresentation.Slides(dd.SlideIndex + 1)
                .Shapes(ff).TextFrame.TextRange.Text = .Shapes(ff).TextFrame.TextRange.Text & "-(2)"
                .Shapes(cc).TextFrame.TextRange.Paragraphs(4, -1).Delete()
                .Shapes(cc).TextFrame.TextRange.Paragraphs(3, -1).Delete()
                .Shapes(cc).TextFrame.TextRange.Paragraphs(2, -1).Delete()
                .Shapes(cc).TextFrame.TextRange.Paragraphs(1, -1).Delete()
              End With
            End If
          End If
        End If
      End If
arif:
      Err.Clear()
      ' Leaves the handler, so the next slide's error is trapped too.
      On Error GoTo -1
    Next
  End Sub
  Public Sub PicPPT()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/05PICPPT.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    On Error Resume Next
    ' Slides are exported as PNG to %TEMP%\PPTtemp at slide size. MkDir failing on an existing
    ' folder is ignored.
    Dim tt As String = String.Concat(Environ("temp"), "\PPTtemp")
    MkDir(tt)
    app.ActivePresentation.Export(tt, "png", app.ActivePresentation.PageSetup.SlideWidth, app.ActivePresentation.PageSetup.SlideHeight)
    Dim ppt As PowerPoint.Presentation = app.Presentations.Add(1)
    Dim cc As Integer
    ' Shorter names first, then by name, so slide 10 follows slide 9 and not slide 1.
    For Each d As String In IO.Directory.GetFiles(tt, "*.png").OrderBy(Function(f) Len(f)).ThenBy(Function(f) f)
      cc = cc + 1
      ' Each image becomes a slide on custom layout 7 of the new presentation, with the picture
      ' covering the whole slide. The file is deleted once it is inserted.
      Dim slide As PowerPoint.Slide = ppt.Slides.AddSlide(cc, ppt.SlideMaster.CustomLayouts(7))
      slide.Shapes.AddPicture(d, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue, 0, 0, ppt.PageSetup.SlideWidth, ppt.PageSetup.SlideHeight)
      slide = Nothing
      Kill(d)
    Next
  End Sub
  Public Sub bianhaos()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/06BianHao.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim w As New BianHao
    w.Show()
  End Sub
  Public Sub jianfei()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/07JianFei.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim d As New JianFeiFm
    d.Show()
  End Sub
  ''' <summary>
  ''' GetValue returns the "" default when the value is missing and Nothing when the key is missing.
  ''' </summary>
  Public Function RegRead(ByVal 键值名 As String) As String
    Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\PPTJingLing", 键值名, "")
  End Function
  Public Function RegRead2(ByVal 键值名 As String) As String
    Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\PPTMiMi", 键值名, "")
  End Function
  Public Sub Daochupic()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/08DaoChuPic.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    On Error Resume Next
    ' Dialog type 4 picks a folder; type 3 elsewhere picks files.
    Dim dl As Microsoft.Office.Core.FileDialog = app.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFolderPicker), bg As String
    If dl.Show Then
      bg = dl.SelectedItems(1)
    Else
      Exit Sub
    End If
    dl = Nothing
    Dim sld As PowerPoint.Slide, shp As PowerPoint.Shape, cc As Integer
    bg = bg & IIf(Right(bg, 1) = "\", "", "\")
    For Each sld In app.ActivePresentation.Slides
      For Each shp In sld.Shapes
        ' Pictures are found by shape name only. A renamed picture is skipped, and any shape named
        ' Picture* or 图片* is included.
        If shp.Name Like "Picture*" Or shp.Name Like "图片*" Then
          ' cc counts every matching shape, even when no image reaches the clipboard, so file
          ' numbers can have gaps. Example name: "003 自来第 5 页.bmp".
          cc = cc + 1
          ' Under WPS the shape goes through the clipboard and is saved with a .jpg name;
          ' otherwise Shape.Export writes a BMP.
          If InStr(app.Path, "WPS") > 0 Then
            shp.Copy()
            If My.Computer.Clipboard.ContainsImage Then
              Dim n As System.Drawing.Image = My.Computer.Clipboard.GetImage()
              n.Save(bg & Format(cc, "000") & " 自来第 " & sld.SlideIndex & " 页.jpg")
            End If
          Else
            shp.Export(bg & Format(cc, "000") & " 自来第 " & sld.SlideIndex & " 页.bmp", PowerPoint.PpShapeFormat.ppShapeFormatBMP)
          End If
        End If
      Next
    Next
    ' Explorer opens only when at least one picture matched.
    If cc > 0 Then
      Shell("explorer """ & bg & """", vbMaximizedFocus)
    End If
  End Sub
  Public Sub picsuofang()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/09SuoFangPic.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim ppp As New PicResize
    ppp.Show()
  End Sub
  Public Sub tongyi() '统一图片大小
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/10TongYiSize.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim tyy As Boolean = True
    Dim fbl As String
    Dim O1 As Double, O2 As Double
    While tyy
      fbl = InputBox("请指定分辨率，格式为【800*600】" & vbCr & "前者为宽度，后者为高度", "确认分辨率")
      If Len(fbl) = 0 Or fbl = "False" Then Exit Sub
      ' Input must be width*height, with both parts numeric and at least 10; "800*600" gives O1 =
      ' 800 and O2 = 600. An empty answer ends the command; any other invalid input asks again.
      If (Len(fbl) >= 5 And InStr(fbl, "*") > 0) Then
        If IsNumeric(Left(fbl, InStr(1, fbl, "*") - 1)) = True And IsNumeric(Right(fbl, Len(fbl) - InStr(1, fbl, "*"))) = True Then
          O1 = Left(fbl, InStr(1, fbl, "*") - 1)
          O2 = Right(fbl, Len(fbl) - InStr(1, fbl, "*"))
          If O1 >= 10 And O2 >= 10 Then
            tyy = False
          Else
            MsgBox("宽度和高度都必须大于等于10。", vbOKOnly, "友情提示")
          End If
        Else
          MsgBox("范围的上限和下限必须是数值，请重新输入范围。", vbOKOnly, "友情提示")
        End If
      Else
        MsgBox("请按【800*600】这种格式录入，请重新指定分辨率。", vbOKOnly, "友情提示")
      End If
    End While
    Dim d As Int32, tupian As String
    Dim oldPhoto As System.Drawing.Image
    Dim newPhoto As System.Drawing.Bitmap
    tupian = CreateObject("Wscript.Shell").SpecialFolders.Item("Desktop")
    tupian = tupian & IIf(Right(tupian, 1) = "\", "", "\")
    On Error Resume Next
    ' PicSize on the desktop is deleted with all its contents and recreated on every run.
    My.Computer.FileSystem.DeleteDirectory(tupian & "PicSize", FileIO.DeleteDirectoryOption.DeleteAllContents)
    My.Computer.FileSystem.CreateDirectory(tupian & "PicSize")
    Dim p As Microsoft.Office.Core.FileDialog = app.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFilePicker)
    p.ButtonName = "我选好了"
    p.Title = "请选择图片"
    p.AllowMultiSelect = True
    p.Filters.Add("图片", "*.png;*.jpg;*.bmp;*.gif", 1)
    If p.Show Then
      For d = 1 To p.SelectedItems.Count
        Dim format As System.Drawing.Imaging.ImageFormat
        ' The format follows the last three letters of the file name.
        Select Case LCase(Right(p.SelectedItems(d), 3))
          Case "jpg"
            format = System.Drawing.Imaging.ImageFormat.Jpeg
          Case "png"
            format = System.Drawing.Imaging.ImageFormat.Png
          Case "bmp"
            format = System.Drawing.Imaging.ImageFormat.Bmp
          Case "gif"
            format = System.Drawing.Imaging.ImageFormat.Gif
          Case Else
            format = System.Drawing.Imaging.ImageFormat.Icon
        End Select
        oldPhoto = System.Drawing.Image.FromFile(p.SelectedItems(d))
        ' The image is stretched to exactly O1×O2 and its aspect ratio is not kept, so 1600×900 at
        ' 800*600 comes out distorted.
        newPhoto = New System.Drawing.Bitmap(oldPhoto, CInt(O1), CInt(O2))
        ' Dir returns only the file name, so the output keeps the original name and extension.
        newPhoto.Save(tupian & "PicSize\" & Dir(p.SelectedItems(d).ToString), format)
        newPhoto.Dispose()
        oldPhoto.Dispose()
      Next
      MsgBox("转换完成", vbInformation, "友情提示")
      Shell("explorer.exe /select, " & tupian & "PicSize\" & Dir(p.SelectedItems(1).ToString), vbMaximizedFocus)
    Else
      Exit Sub
    End If
    p = Nothing
  End Sub
  Public Sub ZhuanHuan()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/11GeShi.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    On Error Resume Next
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim d As Int32, tupian As String
    Dim oldPhoto As System.Drawing.Image
    Dim newPhoto As System.Drawing.Bitmap
    Dim GeShi, DaoChu As String, p1 As Byte
    While True
      ' 1, 2 or 3 picks the format, 0 ends the command, and other numbers ask again.
      p1 = InputBox("要转换成哪种格式?, 只能输入1、2、3" & vbLf & "1: *.jpg" & vbLf & "2: *.png" & vbLf & "3: *.bmp", "请选择格式编号")
      If p1 = 1 Or p1 = 2 Or p1 = 3 Then
        Exit While
      ElseIf p1 = 0 Then
        Exit Sub
      End If
    End While
    GeShi = Choose(p1, ".jpg", ".png", ".bmp")
    '--用于设置文件图片的格式，自己可以修改相关代码，就可以把所有格式转化为自己想要的格式。
    Dim p As Microsoft.Office.Core.FileDialog = app.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFilePicker)
    p.Title = "请选择需要转换格式的图片文件"
    p.ButtonName = "我选好图片了"
    p.AllowMultiSelect = True
    p.Filters.Add("图片文件", "*.jpg;*.png;*.bmp;*.gif", 1)
    If p.Show Then
      Dim format As System.Drawing.Imaging.ImageFormat, OpenFilePath As String
      tupian = CreateObject("Wscript.Shell").SpecialFolders.Item("Desktop")
      tupian = tupian & IIf(Right(tupian, 1) = "\", "", "\")
      On Error Resume Next
      ' PicGeshi on the desktop is deleted with all its contents and recreated on every run.
      My.Computer.FileSystem.DeleteDirectory(tupian & "PicGeshi", FileIO.DeleteDirectoryOption.DeleteAllContents)
      My.Computer.FileSystem.CreateDirectory(tupian & "PicGeshi")
      For d = 1 To p.SelectedItems.Count
        OpenFilePath = p.SelectedItems(d)
        ' The last four characters are taken as the extension: "photo.png" converted with .jpg
        ' becomes "photo.jpg" in PicGeshi.
        DaoChu = tupian & "PicGeshi\" & Left(Dir(OpenFilePath), Len(Dir(OpenFilePath)) - 4) & GeShi
        Select Case LCase(Right(GeShi, 3))
          Case "jpg"
            format = System.Drawing.Imaging.ImageFormat.Jpeg
          Case "png"
            format = System.Drawing.Imaging.ImageFormat.Png
          Case "bmp"
            format = System.Drawing.Imaging.ImageFormat.Bmp
          Case "gif"
            format = System.Drawing.Imaging.ImageFormat.Gif
          Case Else
            format = System.Drawing.Imaging.ImageFormat.Icon
        End Select
        oldPhoto = System.Drawing.Image.FromFile(OpenFilePath)
        ' The image is redrawn at the same size; only the file format changes.
        newPhoto = New System.Drawing.Bitmap(oldPhoto, oldPhoto.Width, oldPhoto.Height)
        newPhoto.Save(DaoChu, format)
        newPhoto.Dispose()
        oldPhoto.Dispose()
      Next
      ' Explorer opens with the first converted file selected.
      Shell("explorer.exe /select, " & tupian & "PicGeshi\" & Left(Dir(p.SelectedItems(1).ToString), Len(Dir(p.SelectedItems(1).ToString)) - 4) & GeShi, vbMaximizedFocus)
    Else
      Exit Sub
    End If
    p = Nothing
  End Sub
  Public Sub abouts()
    Dim Mfaq As New About
    Mfaq.Show()
  End Sub
  Public Sub insertpages()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/ChaRuYe.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim p As New InsertPage
    p.Show()
  End Sub
  Public Sub heBing()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/hebin.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim p As New 合并文档
    p.Show()
  End Sub

  Public Sub PPTToExcelSub()
    If My.Computer.Keyboard.CtrlKeyDown Then
      Shell("explorer.exe """ & "http://ppt-help.example/PPT/Teaching/PPT2Excel.htm" & """", vbMaximizedFocus)
      Exit Sub
    End If
    If RegRead2("Paths2") <> "lanvetecPPT" Then Exit Sub
    If blll = False Then
      MsgBox(QQQQQ)
      Exit Sub
    End If
    If CNTBl = False Then
      Call WeiZC()
      Exit Sub
    End If
    Dim p As New PPTToExcel
    p.Show()
  End Sub
End Module
End Namespace
