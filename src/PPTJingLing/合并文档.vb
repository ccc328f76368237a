' Merges several PowerPoint files the user picks into one new presentation. Each picked file is
' opened and may have slides trimmed, depending on the selected radio button. Its slides are then
' copied and pasted into the destination, which is created on first use, and the file is closed.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Namespace PPTJingLing
Public Class 合并文档

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim destinationPresentation As Microsoft.Office.Interop.PowerPoint.Presentation = Nothing
        With Globals2.PowerPointHost.Application.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFilePicker)
            .Filters.Add("All Files", "*.pptx;*.ppt", Reflection.Missing.Value)
            .Title = "选择多个PPT进行合并："
            ' A zero result means the dialog was cancelled, so the form stays open and no message
            ' is shown.
            If (.Show = 0) Then
                Exit Sub
            Else
                ' SelectedItems is 1-based, hence the i + 1 index.
                For i As Integer = 0 To .SelectedItems.Count - 1
                    Dim p1 As Microsoft.Office.Interop.PowerPoint.Presentation = Globals2.PowerPointHost.Application.Presentations.Open(.SelectedItems(i + 1).ToString(), MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
                    If RadioButton1.Checked Then
                        p1.Slides.Range().Copy()
                        If destinationPresentation Is Nothing Then
                            destinationPresentation = Globals2.PowerPointHost.Application.Presentations.Add(MsoTriState.msoCTrue)
                        End If
                        ' Paste targets the active presentation, so the destination window is
                        ' activated first to make the slides land there.
                        destinationPresentation.Windows(1).Activate()
                        Globals2.PowerPointHost.Application.ActivePresentation.Slides.Paste()
                    ElseIf RadioButton2.Checked Then
                        ' Trimming happens only for files with more than two slides. The first
                        ' file loses its last slide, the last file loses its first slide, and
                        ' middle files lose both. For example, three five-slide files yield 4 + 3
                        ' + 4 = 11 slides. With a single file, i = 0 matches first, so only its
                        ' last slide goes.
                        If p1.Slides.Count > 2 Then
                            If i = 0 Then
                                p1.Slides(p1.Slides.Count).Delete()
                            ElseIf i = .SelectedItems.Count - 1 Then
                                p1.Slides(1).Delete()
                            Else
                                p1.Slides(1).Delete()
                                p1.Slides(p1.Slides.Count).Delete()
                            End If
                        End If
                        If destinationPresentation Is Nothing Then
                            destinationPresentation = Globals2.PowerPointHost.Application.Presentations.Add(MsoTriState.msoCTrue)
                        End If
                        p1.Slides.Range().Copy()
                        destinationPresentation.Windows(1).Activate()
                        Globals2.PowerPointHost.Application.ActivePresentation.Slides.Paste()
                    Else
                        ' In this remaining case, every file with more than two slides loses both
                        ' its first and last slide.
                        If p1.Slides.Count > 2 Then
                            p1.Slides(1).Delete()
                            p1.Slides(p1.Slides.Count).Delete()
                        End If
                        If destinationPresentation Is Nothing Then
                            destinationPresentation = Globals2.PowerPointHost.Application.Presentations.Add(MsoTriState.msoCTrue)
                        End If
                        p1.Slides.Range().Copy()
                        destinationPresentation.Windows(1).Activate()
                        Globals2.PowerPointHost.Application.ActivePresentation.Slides.Paste()
                    End If
                    p1.Close()
                Next
            End If
        End With
        MsgBox("合并完成！", MsgBoxStyle.Information, "提示：")
        Me.Close()
    End Sub

    Private Sub 合并文档_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Tooltips describe what each merge option does to the first and last slides.
        Me.ToolTip1.SetToolTip(Me.RadioButton1, "将合并文档包含所有页面（含首尾两张页面）")
        Me.ToolTip1.SetToolTip(Me.RadioButton2, "将合并文档去除首尾两张页面，保证生成文章的流畅性")
        Me.ToolTip1.SetToolTip(Me.RadioButton3, "仅去除首尾两张页面，不对合并文档做任何修改")
    End Sub
End Class
End Namespace
