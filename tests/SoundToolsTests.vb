Imports System.Drawing
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Xunit

Public Class SoundToolsTests
    ''' <summary>What the reading voice was asked to say since it had said count texts.</summary>
    Private Shared Function SaidSince(ByVal count As Integer) As String()
        ' Spoken is a running log on a voice shared by all tests, so each test compares only the
        ' entries added after a count it took earlier.
        Return Voice().Spoken.Skip(count).ToArray()
    End Function

    Private Shared Function Voice() As SAPI.SpVoice
        ' The voice is kept on the global host rather than on a ribbon, so every new ribbon speaks
        ' through the same object.
        Return Globals2.PowerPointHost.语音
    End Function

    ''' <summary>How many texts the reading voice has been asked to say so far.</summary>
    Private Shared Function SaidCount() As Integer
        ' The voice is Nothing until some reading first creates it; that case counts as zero texts
        ' said.
        Return If(Voice() Is Nothing, 0, Voice().Spoken.Count)
    End Function

    ''' <summary>Reads two paragraphs of selected text with 朗读 and gives how many texts the voice had said before.</summary>
    Private Shared Function ReadTwoParagraphs(ByVal ribbon As PPTJingLing.Ribbon1) As Integer
        Dim pres As Presentation = TestHost.NewPresentation("题目")
        Dim body As Shape = pres.Slides(1).Shapes(2)
        ' vbCr separates paragraphs in PowerPoint text, so the voice is asked to say two separate
        ' texts.
        body.TextFrame.TextRange.Text = "第一段" & vbCr & "第二段"
        body.TextFrame.TextRange.Select()
        Dim before As Integer = SaidCount()
        TestHost.Click(ribbon, "Button10")
        Assert.Equal({"第一段", "第二段"}, SaidSince(before))
        ' Returning the starting count lets the callers keep comparing every later button's speech
        ' from the same point.
        Return before
    End Function

    <Fact>
    Public Sub 朗读_ReadsTheSelectedTextParagraphByParagraph()
        ReadTwoParagraphs(TestHost.NewRibbon())
        ' Reading on its own does not leave the voice stopped.
        Assert.False(Voice().Stopped)
    End Sub

    <Fact>
    Public Sub 朗读_WithNothingSelectedReadsThePresentationSlideBySlide()
        Dim pres As Presentation = TestHost.NewPresentation("甲", "乙")
        pres.Slides(2).Shapes(2).TextFrame.TextRange.Text = "丙"
        Dim before As Integer = SaidCount()
        TestHost.Click(TestHost.NewRibbon(), "Button10")
        ' Slide 1's empty subtitle yields no entry, so empty shapes are skipped while the rest are
        ' read in slide and shape order.
        Assert.Equal({"甲", "乙", "丙"}, SaidSince(before))
    End Sub

    <Fact>
    Public Sub 下一段_ReadsTheNextParagraphAndNothingPastTheLast()
        Dim ribbon As PPTJingLing.Ribbon1 = TestHost.NewRibbon()
        Dim before As Integer = ReadTwoParagraphs(ribbon)
        TestHost.Click(ribbon, "Button12")
        TestHost.Click(ribbon, "Button12")
        ' The two clicks add a single 第二段: the entries fit a position left on the first paragraph
        ' after Button10, where one step forward reads the second paragraph and a further step
        ' past the last says nothing.
        Assert.Equal({"第一段", "第二段", "第二段"}, SaidSince(before))
    End Sub

    <Fact>
    Public Sub 上一段_ReadsThePreviousParagraphAndNothingBeforeTheFirst()
        Dim ribbon As PPTJingLing.Ribbon1 = TestHost.NewRibbon()
        Dim before As Integer = ReadTwoParagraphs(ribbon)
        TestHost.Click(ribbon, "Button11")
        TestHost.Click(ribbon, "Button12")
        TestHost.Click(ribbon, "Button11")
        TestHost.Click(ribbon, "Button11")
        ' From the first paragraph, going back says nothing, forward says 第二段, back says 第一段, and
        ' back again at the first paragraph says nothing: four clicks give two entries.
        Assert.Equal({"第一段", "第二段", "第二段", "第一段"}, SaidSince(before))
    End Sub

    <Fact>
    Public Sub 停止朗读_StopsTheReading()
        Dim ribbon As PPTJingLing.Ribbon1 = TestHost.NewRibbon()
        Dim before As Integer = ReadTwoParagraphs(ribbon)
        TestHost.Click(ribbon, "Button13")
        Assert.True(Voice().Stopped)
        ' Stopping says nothing further, so only the two paragraphs are recorded.
        Assert.Equal(2, SaidSince(before).Length)
    End Sub

    Private Shared Function AddPicture(ByVal slide As Slide, ByVal folder As String) As Shape
        Dim file As String = IO.Path.Combine(folder, "pic.png")
        Using bmp As New Bitmap(40, 30)
            bmp.Save(file, Imaging.ImageFormat.Png)
        End Using
        ' The blank 40x30 image is embedded rather than linked and placed at 100,50 at its own
        ' size.
        Return slide.Shapes.AddPicture(file, MsoTriState.msoFalse, MsoTriState.msoTrue, 100, 50)
    End Function

    <Fact>
    Public Sub 听图说话_SpeaksTheWordsIntoAWavBesideThePresentationAndAddsItNextToThePicture()
        Dim folder As String = TestHost.TempFolder()
        Dim pres As Presentation = TestHost.NewPresentation("题目")
        ' Saving first gives the presentation a folder, and the wav file is written there.
        pres.SaveAs(IO.Path.Combine(folder, "讲稿.pptx"))
        Dim pic As Shape = AddPicture(pres.Slides(1), folder)
        pic.Select()
        Using d As New DialogAnswerer("这是一只小猫")
            TestHost.Click(TestHost.NewRibbon(), "Button17")
        End Using
        ' Shape 4 follows the two placeholders and the picture.
        Dim sound As Shape = pres.Slides(1).Shapes(4)
        Assert.Equal(MsoShapeType.msoMedia, sound.Type)
        ' The sound is placed at the picture's right edge and level with its top.
        Assert.Equal({pic.Left + pic.Width, pic.Top}, {sound.Left, sound.Top})
        ' GetDirectoryName drops the trailing separator that TempFolder adds, so one is appended
        ' before comparing.
        Assert.Equal(IO.Path.GetFullPath(folder), IO.Path.GetDirectoryName(sound.MediaFile) & IO.Path.DirectorySeparatorChar)
        Dim wav As Byte() = IO.File.ReadAllBytes(sound.MediaFile)
        Assert.Equal("RIFF", System.Text.Encoding.ASCII.GetString(wav, 0, 4))
        ' More than 10000 bytes shows real audio was written, not only a header.
        Assert.True(wav.Length > 10000)
        ' The header states the true length: the RIFF size, and the data chunk's size after it.
        Assert.Equal(wav.Length - 8, BitConverter.ToInt32(wav, 4))
        ' "data" at offset 36 means the header is the plain 44 bytes, with no chunk between the
        ' format chunk and the data.
        Assert.Equal("data", System.Text.Encoding.ASCII.GetString(wav, 36, 4))
        Assert.Equal(wav.Length - 44, BitConverter.ToInt32(wav, 40))
    End Sub

    <Fact>
    Public Sub 听图说话_RefusesNoPictureAndNoWords()
        Dim folder As String = TestHost.TempFolder()
        Dim pres As Presentation = TestHost.NewPresentation("题目")
        Dim ribbon As PPTJingLing.Ribbon1 = TestHost.NewRibbon()
        ' Shape 1 is a title placeholder, not a picture, so the step warns without opening the
        ' input box.
        pres.Slides(1).Shapes(1).Select()
        Using d As New DialogAnswerer("文字")
            TestHost.Click(ribbon, "Button17")
            Assert.Equal({"友情提示: 请先选中要配音的图片。"}, d.Seen)
        End Using
        AddPicture(pres.Slides(1), folder).Select()
        ' With no answers queued, DialogAnswerer cancels the input box, which counts as no words
        ' given.
        Using d As New DialogAnswerer()
            TestHost.Click(ribbon, "Button17")
            ' The input box is recorded first, so the warning is the last dialog seen.
            Assert.Equal("友情提示: 没有输入配音文字，未添加声音。", d.Seen.Last())
        End Using
        ' Neither refusal added a sound: the slide keeps its two placeholders and the picture.
        Assert.Equal(3, pres.Slides(1).Shapes.Count)
    End Sub
End Class
