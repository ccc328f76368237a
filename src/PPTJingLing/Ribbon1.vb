' Ribbon event handlers for the PowerPoint add-in: most buttons pass straight to one routine on
' PowerPointHost or ConverterLauncher, and three buttons carry their own logic. At load, the
' ribbon swaps built-in icons when the host application's install path contains "WPS". Buttons 18,
' 19 and 20 share a gate. The status from PowerPointHost.读取状态("isend") must be "00", and
' ConverterLauncher must report ready, or the click stops. Buttons 18 and 19 then export slides
' through 保存图片. Button 20 builds a new presentation with one slide per chosen picture.
Imports Globals2
Imports App.Launcher

Namespace PPTJingLing
Public Class Ribbon1

    Private components As System.ComponentModel.IContainer

    ''' <summary>The ribbon is built with the factory the add-in's host handed over at start-up.</summary>
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())
        InitializeComponent()
    End Sub

    Private Sub Ribbon1_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
        ' InStr gives 0 when "WPS" is absent from the path, so only a match replaces the icons of
        ' Buttons 1–8 and 10. Every other button, and every button under any other host, keeps the
        ' icon it already has.
        If InStr(PowerPointHost.PptApp.Path, "WPS") > 0 Then
            Button1.OfficeImageId = "MacroSecurityInCurrentForm"
            Button2.OfficeImageId = "FileConvertToMicrosoftWord"
            Button3.OfficeImageId = "SpellingAndGrammar"
            Button4.OfficeImageId = "CreateReportPdfMakerOfficeMale"
            Button5.OfficeImageId = "DocumentLibraryListSettings"
            Button6.OfficeImageId = "DataExportExcel"
            Button7.OfficeImageId = "ContentControlListChoose"
            Button8.OfficeImageId = "XMLMapXPath"
            Button10.OfficeImageId = "ReviewSpeech"
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button1.Click
        ' The single-line handlers from here through Button17 pass no arguments and do no checks.
        ' Any gating or error handling is left to the called routine.
        PowerPointHost.图片识别()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button2.Click
        PowerPointHost.图片转word()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button3.Click
        PowerPointHost.格式整理()
    End Sub
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button4.Click
        PowerPointHost.PDF转Word()
    End Sub
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button5.Click
        PowerPointHost.Word转PDF()
    End Sub
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button6.Click
        PowerPointHost.word转Excel()
    End Sub
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button7.Click
        PowerPointHost.组件复制()
    End Sub
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button8.Click
        PowerPointHost.创意仿制()
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button10.Click
        PowerPointHost.朗读()
    End Sub
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button11.Click
        PowerPointHost.上一段()
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button12.Click
        PowerPointHost.下一段()
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button13.Click
        PowerPointHost.停止朗读()
    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button14.Click
        PowerPointHost.显示更多()
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button9.Click
        PowerPointHost.文件分割()
    End Sub

    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button15.Click
        ConverterLauncher.LaunchConverter()
    End Sub

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button16.Click
        PowerPointHost.设置超链接()
    End Sub

    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button17.Click
        PowerPointHost.听图说话()
    End Sub


    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button18.Click
        ' A status other than "00" ends the click silently. The test runs before the readiness
        ' check, so no warning appears in that case.
        If PowerPointHost.读取状态("isend") <> "00" Then Exit Sub

        If Not ConverterLauncher._isConverterReady Then
            MsgBox(ConverterLauncher.WarningText, vbInformation, "抱歉")
        Else
            保存图片(True)
            MsgBox("导出成功", vbInformation, "恭喜")
        End If
    End Sub

    Private Sub Button19_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button19.Click
        If PowerPointHost.读取状态("isend") <> "00" Then Exit Sub

        If Not ConverterLauncher._isConverterReady Then
            MsgBox(ConverterLauncher.WarningText, vbInformation, "抱歉")
        Else
            保存图片(False)
            MsgBox("导出成功", vbInformation, "恭喜")
        End If
    End Sub

    Private Sub Button20_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button20.Click
        ' Holding Ctrl turns this click into a launcher for a fixed executable path. That branch
        ' returns before the status and readiness gates, so those gates never apply to it.
        If My.Computer.Keyboard.CtrlKeyDown Then
            If IO.File.Exists("D:\Program Files\Microsoft Office\HeYingCe.exe") Then
                Shell("D:\Program Files\Microsoft Office\HeYingCe.exe", AppWinStyle.MaximizedFocus)
            Else
                MsgBox("未找到 D:\Program Files\Microsoft Office\HeYingCe.exe", MsgBoxStyle.Information)
            End If
            Exit Sub
        End If

        If PowerPointHost.读取状态("isend") <> "00" Then Exit Sub

        If Not ConverterLauncher._isConverterReady Then
            MsgBox(ConverterLauncher.WarningText, MsgBoxStyle.Information, "抱歉")
            Exit Sub
        End If

        '显示文件选择
        On Error Resume Next
        ' Under On Error Resume Next, a failing step, such as an unreadable picture, is skipped
        ' and the loop goes on. The final message still shows.
        Dim fs
        ' Holds the slide index of the last slide added. The loop raises it before each insert, so
        ' pictures land at slides 2, 3, 4 and so on, after the title slide.
        Dim myFirstInsertNum As Object = 1
        Dim ScaleRatio
        Dim TempString As String

        With PowerPointHost.PptApp.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFilePicker)
            .AllowMultiSelect = True
            .ButtonName = "选择图片"
            .Filters.Clear()
            .Filters.Add("图片", "*.*", Reflection.Missing.Value)
            .Title = "请选择需要插入PPT的图片，可以多次选择"
            ' -1 means the user confirmed the picker. Any other result takes the Else branch and
            ' exits without creating a presentation.
            If .Show = -1 Then
                '新建一个PPT
                PowerPointHost.PptApp.Presentations.Add(Microsoft.Office.Core.MsoTriState.msoTrue)
                ' Title slide of the new deck. Its title becomes the name of the folder that holds
                ' the first selected file.
                PowerPointHost.PptApp.ActivePresentation.Slides.Add(1, Microsoft.Office.Interop.PowerPoint.PpSlideLayout.ppLayoutTitle)

                TempString = .SelectedItems(1).ToString()

                With PowerPointHost.PptApp.ActivePresentation.Slides(1)
                    ' The path is split on the separator, and the element one before the last is
                    ' the parent folder. For example, "C:\pics\trip\a.jpg" splits into four parts,
                    ' UBound is 3, and index 2 gives "trip".
                    .Shapes(1).TextFrame.TextRange.Text = Split(TempString, IO.Path.DirectorySeparatorChar)(UBound(Split(TempString, IO.Path.DirectorySeparatorChar)) - 1)
                    ' The subtitle is today's date, in the year-month-day pattern shown.
                    .Shapes(2).TextFrame.TextRange.Text = Format(Today, "yyyy年MM月dd日")
                End With

                For Each fs In .SelectedItems
                    myFirstInsertNum = myFirstInsertNum + 1
                    PowerPointHost.PptApp.ActivePresentation.Slides.Add(myFirstInsertNum, Microsoft.Office.Interop.PowerPoint.PpSlideLayout.ppLayoutText)
                    With PowerPointHost.PptApp.ActivePresentation.Slides(myFirstInsertNum) '插入新页面
                        ' The text layout has a body placeholder in position 2, and it is removed
                        ' so the picture is the slide's only content besides the title.
                        .Shapes(2).Delete() '删除PPT副标题
                        ' Dir returns only the file name, and the last four characters are cut
                        ' off. "a.jpg" gives the title "a", which fits a dot followed by a
                        ' three-letter extension.
                        .Shapes(1).TextFrame.TextRange.Text = Left(Dir(fs), Len(Dir(fs)) - 4)
                        ' The picture is embedded rather than linked, and -1 for width and height
                        ' inserts it at its native size before it is rescaled.
                        With .Shapes.AddPicture(fs, Microsoft.Office.Core.MsoTriState.msoFalse, _
                                                   Microsoft.Office.Core.MsoTriState.msoTrue, 0, 0, -1, -1)
                            ' The aspect ratio is taken before Height changes, because a locked
                            ' aspect ratio can change Width along with Height.
                            ScaleRatio = (.Width / .Height)
                            ' Each picture is set to 342 points tall. An 800×600 image has a ratio
                            ' of about 1.333, so it becomes about 456 points wide.
                            .Height = 342
                            .Width = ScaleRatio * .Height
                            ' The left edge centres the picture using the slide width. On a
                            ' 720-point slide, a 456-point picture gets a Left of (720 − 456) / 2
                            ' = 132.
                            .Top = 143
                            '图片在页面上居中
                            .Left = (PowerPointHost.PptApp.ActivePresentation.PageSetup.SlideWidth - .Width) / 2
                        End With
                    End With
                Next
            Else
                ' A cancelled picker leaves here, so the closing message never appears.
                Exit Sub
            End If
        End With

        ' Reached only when the dialog was confirmed.
        MsgBox("图片已经全部插入到PPT中", MsgBoxStyle.Information, "抱歉")
    End Sub

    ''' <summary>
    ''' Saves slides of the active presentation as PNG pictures, one per slide named by its number,
    ''' into the folder chosen: every slide, or only the current one. A cancelled picker saves nothing.
    ''' </summary>
    Friend Sub 保存图片(ByVal 全部 As Boolean)
        Dim folder As String
        With PowerPointHost.PptApp.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFolderPicker)
            .Title = "选择保存图片的文件夹"
            If .Show <> -1 Then Exit Sub
            folder = .SelectedItems(1)
        End With
        ' A separator is added only when the path lacks a trailing one. A drive root such as "D:\"
        ' already ends with it and is left as is.
        folder &= IIf(Strings.Right(folder, 1) = IO.Path.DirectorySeparatorChar, "", IO.Path.DirectorySeparatorChar)
        If 全部 Then
            ' Each file is named by the slide's position in the deck, which gives 1.png, 2.png and
            ' so on.
            For Each sld As Microsoft.Office.Interop.PowerPoint.Slide In PowerPointHost.PptApp.ActivePresentation.Slides
                sld.Export(folder & sld.SlideIndex & ".png", "PNG")
            Next
        Else
            ' The current slide is read from the active window's view, so this branch exports
            ' whichever slide that window is showing.
            With PowerPointHost.PptApp.ActiveWindow.View.Slide
                .Export(folder & .SlideIndex & ".png", "PNG")
            End With
        End If
    End Sub
End Class


End Namespace
