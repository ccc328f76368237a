Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace Globals2
Partial Friend Module PowerPointHost
    ' SAPI's SpeechVoiceSpeakFlags and SpeechStreamFileMode.
    Private Const SVSFlagsAsync As Integer = 1
    Private Const SVSFPurgeBeforeSpeak As Integer = 2
    Private Const SSFMCreateForWrite As Integer = 3

    ''' <summary>The voice that reads aloud, made by the first 朗读.</summary>
    Friend 语音 As Object
    ''' <summary>The text 朗读 took, split into its paragraphs, and the number (from 0) of the one last read.</summary>
    Private 段落 As New List(Of String)
    Private 当前段 As Integer

    ''' <summary>
    ''' Reads the selected text aloud, or with no text selected the text of the whole presentation,
    ''' slide by slide: every paragraph in turn from the first, without waiting for the voice.
    ''' </summary>
    Friend Sub 朗读()
        Dim 文本 As String = ""
        With Application.ActiveWindow
            If .Selection.Type = PpSelectionType.ppSelectionText Then
                文本 = .Selection.TextRange.Text
            Else
                For Each sld As Slide In .Presentation.Slides
                    For Each shp As Shape In sld.Shapes
                        If shp.HasTextFrame = MsoTriState.msoTrue Then 文本 = 文本 & shp.TextFrame.TextRange.Text & vbCr
                    Next
                Next
            End If
        End With
        段落 = Split(Replace(文本, vbLf, vbCr), vbCr).Where(Function(p) Trim(p) <> "").ToList()
        当前段 = 0
        If 语音 Is Nothing Then 语音 = CreateObject("SAPI.SpVoice")
        For i As Integer = 0 To 段落.Count - 1
            ' The first paragraph stops whatever is still being read.
            语音.Speak(段落(i), If(i = 0, SVSFlagsAsync Or SVSFPurgeBeforeSpeak, SVSFlagsAsync))
        Next
    End Sub

    ''' <summary>Reads the paragraph before the one last read; before the first nothing is read.</summary>
    Friend Sub 上一段()
        If 当前段 < 1 Then Exit Sub
        当前段 = 当前段 - 1
        语音.Speak(段落(当前段), SVSFlagsAsync Or SVSFPurgeBeforeSpeak)
    End Sub

    ''' <summary>Reads the paragraph after the one last read; after the last nothing is read.</summary>
    Friend Sub 下一段()
        If 当前段 + 1 >= 段落.Count Then Exit Sub
        当前段 = 当前段 + 1
        语音.Speak(段落(当前段), SVSFlagsAsync Or SVSFPurgeBeforeSpeak)
    End Sub

    ''' <summary>Stops the reading at once.</summary>
    Friend Sub 停止朗读()
        If 语音 Is Nothing Then Exit Sub
        语音.Speak("", SVSFPurgeBeforeSpeak)
    End Sub

    ''' <summary>
    ''' Speaks the words given for the selected picture into a WAV file beside the presentation (in
    ''' the temporary folder while it is unsaved) and puts that sound on the slide right of the picture.
    ''' </summary>
    Friend Sub 听图说话()
        Dim sel As Selection = Application.ActiveWindow.Selection
        If sel.Type <> PpSelectionType.ppSelectionShapes OrElse sel.ShapeRange(1).Type <> MsoShapeType.msoPicture Then
            MsgBox("请先选中要配音的图片。", vbInformation, "友情提示")
            Exit Sub
        End If
        Dim 图片 As Shape = sel.ShapeRange(1)
        Dim 文字 As String = InputBox("请输入这张图片的配音文字", "图片配音")
        If Len(文字) = 0 Then
            MsgBox("没有输入配音文字，未添加声音。", vbInformation, "友情提示")
            Exit Sub
        End If
        Dim 文件夹 As String = Application.ActivePresentation.Path
        If 文件夹 = "" Then 文件夹 = IO.Path.GetTempPath()
        Dim 声音文件 As String = IO.Path.Combine(文件夹, "配音" & Format(Now, "yyyyMMddHHmmssfff") & ".wav")
        Dim 文件 As Object = CreateObject("SAPI.SpFileStream")
        文件.Open(声音文件, SSFMCreateForWrite)
        Dim 配音 As Object = CreateObject("SAPI.SpVoice")
        配音.AudioOutputStream = 文件
        配音.Speak(文字)
        文件.Close()
        图片.Parent.Shapes.AddMediaObject2(声音文件, MsoTriState.msoFalse, MsoTriState.msoTrue, 图片.Left + 图片.Width, 图片.Top)
    End Sub

End Module
End Namespace
