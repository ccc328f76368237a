Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace Globals2
Partial Friend Module PowerPointHost
    ''' <summary>
    ''' Copies the selected shape into a grid of rows*columns ("3*4"): the shape stays in the first
    ''' cell, the copies keep its size and line up beside and below it with an even gap.
    ''' </summary>
    Friend Sub 组件复制()
        Dim sel As Selection = Application.ActiveWindow.Selection
        If sel.Type <> PpSelectionType.ppSelectionShapes And sel.Type <> PpSelectionType.ppSelectionText Then
            MsgBox("请先选定要复制的组件。", vbInformation, "友情提示")
            Exit Sub
        End If
        Dim shp As Shape = sel.ShapeRange(1)
        Dim hl As String = InputBox("请指定行数和列数，格式为【3*4】" & vbCr & "前者为行数，后者为列数", "组件复制")
        If Len(hl) = 0 Then Exit Sub
        ' Parsed as the resolution "800*600" is: the parts left and right of "*" must be numbers.
        Dim 行数 As Integer, 列数 As Integer
        If InStr(hl, "*") > 0 AndAlso IsNumeric(Left(hl, InStr(1, hl, "*") - 1)) AndAlso IsNumeric(Right(hl, Len(hl) - InStr(1, hl, "*"))) Then
            行数 = Left(hl, InStr(1, hl, "*") - 1)
            列数 = Right(hl, Len(hl) - InStr(1, hl, "*"))
        Else
            MsgBox("请按【3*4】这种格式录入行数和列数。", vbOKOnly, "友情提示")
            Exit Sub
        End If
        If 行数 < 1 Or 列数 < 1 Then
            MsgBox("行数和列数都必须大于等于1。", vbOKOnly, "友情提示")
            Exit Sub
        End If
        Const 间距 As Single = 10
        For r As Integer = 0 To 行数 - 1
            For c As Integer = 0 To 列数 - 1
                If r = 0 And c = 0 Then Continue For
                Dim copy As Shape = shp.Duplicate()(1)
                copy.Left = shp.Left + c * (shp.Width + 间距)
                copy.Top = shp.Top + r * (shp.Height + 间距)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Puts a copy of the current slide right after it with every text emptied, so the same layout
    ''' can be filled again, and shows it.
    ''' </summary>
    Friend Sub 创意仿制()
        Dim 新页 As Slide = Application.ActiveWindow.View.Slide.Duplicate()(1)
        For Each shp As Shape In 新页.Shapes
            If shp.HasTextFrame = MsoTriState.msoTrue Then shp.TextFrame.TextRange.Text = ""
        Next
        新页.Select()
    End Sub

    ''' <summary>
    ''' Splits the active presentation at the slide numbers given ("4,8") into files saved beside
    ''' it, name_1, name_2 …, each a copy of the whole file keeping only its run of slides.
    ''' </summary>
    Friend Sub 文件分割()
        Dim pres As Presentation = Application.ActivePresentation
        If pres.Path = "" Then
            MsgBox("请先保存文档，分割出的文件将保存在它所在的文件夹。", vbInformation, "友情提示")
            Exit Sub
        End If
        Dim ym As String = InputBox("请指定新文件开始的页码，用逗号分隔，例如【4,8】" & vbCr & "本文档共 " & pres.Slides.Count & " 页", "文件分割")
        If Len(ym) = 0 Then Exit Sub
        Dim 起页 As New List(Of Integer) From {1}
        For Each s As String In Split(Replace(ym, "，", ","), ",")
            If Not IsNumeric(s) OrElse CInt(s) < 1 OrElse CInt(s) > pres.Slides.Count Then
                MsgBox("页码【" & Trim(s) & "】不在 1 到 " & pres.Slides.Count & " 之间，请重新指定。", vbOKOnly, "友情提示")
                Exit Sub
            End If
            If Not 起页.Contains(CInt(s)) Then 起页.Add(CInt(s))
        Next
        起页.Sort()
        Dim 名称 As String = IO.Path.GetFileNameWithoutExtension(pres.Name)
        Dim 扩展名 As String = IO.Path.GetExtension(pres.Name)
        For k As Integer = 0 To 起页.Count - 1
            Dim 止页 As Integer = If(k = 起页.Count - 1, pres.Slides.Count, 起页(k + 1) - 1)
            Dim 文件 As String = IO.Path.Combine(pres.Path, 名称 & "_" & (k + 1) & 扩展名)
            pres.SaveCopyAs(文件)
            Dim p1 As Presentation = Application.Presentations.Open(文件, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoFalse)
            For i As Integer = p1.Slides.Count To 1 Step -1
                If i < 起页(k) Or i > 止页 Then p1.Slides(i).Delete()
            Next
            p1.Save()
            p1.Close()
        Next
        MsgBox("已分割为 " & 起页.Count & " 个文件，保存在" & vbCr & pres.Path, vbInformation, "友情提示")
    End Sub

    ''' <summary>
    ''' Clears the selected shape's click hyperlink, or sets one from its text: a slide number, an
    ''' e-mail address (mailto:), a web address or an existing file or folder.
    ''' </summary>
    Friend Sub 设置超链接()
        Dim sel As Selection = Application.ActiveWindow.Selection
        If sel.Type <> PpSelectionType.ppSelectionShapes And sel.Type <> PpSelectionType.ppSelectionText Then
            MsgBox("请先选定要设置超链接的对象。", vbInformation, "友情提示")
            Exit Sub
        End If
        Dim shp As Shape = sel.ShapeRange(1)
        Dim link As Hyperlink = shp.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink
        If link.Address <> "" Or link.SubAddress <> "" Then
            link.Delete()
            MsgBox("已清除超链接。", vbInformation, "友情提示")
            Exit Sub
        End If
        Dim wz As String = ""
        If shp.HasTextFrame = MsoTriState.msoTrue Then wz = Trim(shp.TextFrame.TextRange.Text)
        If IsNumeric(wz) AndAlso Val(wz) >= 1 AndAlso Val(wz) <= shp.Parent.Parent.Slides.Count AndAlso Int(Val(wz)) = Val(wz) Then
            link.SubAddress = CStr(Val(wz))
        ElseIf wz Like "?*@?*.?*" And InStr(wz, " ") = 0 Then
            link.Address = "mailto:" & wz
        ElseIf LCase(wz) Like "http://?*" Or LCase(wz) Like "https://?*" Or LCase(wz) Like "ftp://?*" Or LCase(wz) Like "www.?*" Then
            link.Address = wz
        ElseIf wz <> "" AndAlso (IO.File.Exists(wz) Or IO.Directory.Exists(wz)) Then
            link.Address = wz
        Else
            MsgBox("请在对象中输入幻灯片页码、邮件地址、网址或者本地文件、文件夹的路径。", vbInformation, "友情提示")
            Exit Sub
        End If
        MsgBox("已设置超链接：" & If(link.Address = "", "第" & link.SubAddress & "页", link.Address), vbInformation, "友情提示")
    End Sub

    ''' <summary>Opens the add-in's help pages.</summary>
    Friend Sub 显示更多()
        Application.ActivePresentation.FollowHyperlink("http://ppt-help.example/PPT/Teaching/")
    End Sub

End Module
End Namespace
