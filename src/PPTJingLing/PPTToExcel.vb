Imports Excel = Microsoft.Office.Interop.Excel
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports App.Launcher


Namespace PPTJingLing
Public Class PPTToExcel
    ''' <summary>
    ''' LicenseManager.Validate throws a LicenseException when no valid license is granted, so the
    ''' form type cannot be used without one.
    ''' </summary>
    Shared Sub New()
        System.ComponentModel.LicenseManager.Validate(GetType(PPTToExcel))
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim iRow As Integer

        If Globals2.PowerPointHost.GetCopyRight("COPYRIGHT_KEY") <> "COPYRIGHT_VALUE" Then : Exit Sub : End If

        If ConverterLauncher._isConverterReady = False Then
            MsgBox(ConverterLauncher.WarningText, vbInformation, Title:="APP_TITLE")
            Exit Sub
        End If

        ' Slide 1 is never written because its loop pass lands on the header row, so a one-slide
        ' deck has nothing to export.
        If Globals2.PowerPointHost.pptApp.ActivePresentation.Slides.Count = 1 Then
            MsgBox("没有内容可导出！")
            Exit Sub
        End If
        If Len(TextBox1.Text) = 0 Then
            MsgBox("请设置合适宽度！")
            Exit Sub
        End If
        If IsNumeric(TextBox1.Text) = False Then
            MsgBox("宽度不是整数！")
            Exit Sub
        End If
        Dim iTT As Integer
        ' CInt rounds a decimal entry that IsNumeric accepted, so 149.6 becomes 150 and passes the
        ' range check, while 150.6 becomes 151 and is refused.
        iTT = CInt(TextBox1.Text)
        If iTT < 50 Or iTT > 150 Then
            MsgBox("宽度必须在50至150之间")
            Exit Sub
        End If

        Dim oXL As Excel.Application
        Dim oSht As Excel.Worksheet
        Dim iValue As Integer
        Dim bCreated As Boolean
        ' GetObject fails when no Excel instance is running; that failure alone is skipped.
        On Error Resume Next
        oXL = GetObject(, "excel.Application")

        If Err.Number <> 0 Then
            oXL = CreateObject("excel.Application")
            ' bCreated decides at the end whether Excel is quit or only the new workbook is
            ' closed.
            bCreated = True
        End If
        On Error GoTo 0
        oXL.Visible = True
        oXL.Workbooks.Add()
        ' In the unchecked layout, column A holds the title and shape copies start at column B;
        ' the checked layout adds the subtitle in B and starts copies at C.
        If CheckBox2.Checked = False Then
            oXL.ScreenUpdating = False
            oXL.ActiveWorkbook.Windows(1).Visible = True
            oSht = oXL.ActiveSheet
            oSht.Cells(1, 1).Value = "页码"
            oSht.Cells(1, 2).Value = "序号"

            For Each oSdt As PowerPoint.Slide In Globals2.PowerPointHost.pptApp.ActivePresentation.Slides

                ' iRow equals the slide's position, so slide n lands in row n and row 1 keeps the
                ' headers.
                iRow = iRow + 1
                If CheckBox1.Checked Then
                    ' With CheckBox1 checked, the loop stops on the last slide and leaves it out.
                    If iRow = Globals2.PowerPointHost.pptApp.ActivePresentation.Slides.Count Then
                        Exit For
                    End If
                End If
                If iRow > 1 Then

                    iValue = 0
                    ' Each exported slide needs a shape named 标题; with On Error GoTo 0 in effect,
                    ' a missing one raises out of the handler.
                    oSht.Cells(iRow, 1).Value = oSdt.Shapes("标题").TextFrame.TextRange.Text

                    If CheckBox3.Checked Then

                        For Each osp As PowerPoint.Shape In oSdt.Shapes

                            ' Like with a trailing * matches name prefixes, so shapes with any of
                            ' the three prefixes are skipped and every other shape gets its own
                            ' column.
                            If (osp.Name Like "文本类型*") = False And (osp.Name Like "文本占位符*") = False And (osp.Name Like "标题占位符*") = False Then
                                iValue = iValue + 1
                                osp.Copy()


                                ' Paste drops the copy at the sheet's current selection and leaves
                                ' it selected, which is why the following lines move and resize it
                                ' through Selection.
                                oSht.Paste()
                                oXL.Selection.Left = oXL.Cells(iRow, iValue + 1).Left + 1
                                oXL.Selection.Top = oXL.Cells(iRow, iValue + 1).Top + 1
                                ' With the lock on, setting Width rescales Height in proportion.
                                oXL.Selection.ShapeRange.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue
                                oXL.Selection.Width = iTT
                                ' Row height follows the width setting, for example 80 gives 82
                                ' points, and it applies to the whole row.
                                oSht.Cells(iRow, 1).RowHeight = iTT + 2


                                ' Column width follows the copy's scaled height, so a copy 80
                                ' points high gives a width of 12.96.
                                oXL.Cells(iRow, iValue + 1).ColumnWidth = oXL.Selection.Height * 0.162

                            End If
                        Next
                    End If

                End If


            Next

            oXL.ScreenUpdating = True
        Else
            oXL.ScreenUpdating = False
            oXL.ActiveWorkbook.Windows(1).Visible = True
            oSht = oXL.ActiveSheet
            oSht.Cells(1, 1).Value = "页码"
            oSht.Cells(1, 2).Value = "标题"
            oSht.Cells(1, 3).Value = "序号"

            For Each oSdt As PowerPoint.Slide In Globals2.PowerPointHost.pptApp.ActivePresentation.Slides

                iRow = iRow + 1
                If CheckBox1.Checked Then
                    If iRow = Globals2.PowerPointHost.pptApp.ActivePresentation.Slides.Count Then
                        Exit For
                    End If
                End If
                If iRow > 1 Then

                    iValue = 0
                    oSht.Cells(iRow, 1).Value = oSdt.Shapes("标题").TextFrame.TextRange.Text
                    ' The checked layout also needs a shape named 副标题 on every exported slide.
                    oSht.Cells(iRow, 2).Value = oSdt.Shapes("副标题").TextFrame.TextRange.Text
                    If CheckBox3.Checked Then

                        For Each osp As PowerPoint.Shape In oSdt.Shapes

                            If (osp.Name Like "文本类型*") = False And (osp.Name Like "文本占位符*") = False And (osp.Name Like "标题占位符*") = False Then
                                iValue = iValue + 1
                                osp.Copy()


                                oSht.Paste()
                                oXL.Selection.Left = oXL.Cells(iRow, iValue + 2).Left + 1
                                oXL.Selection.Top = oXL.Cells(iRow, iValue + 2).Top + 1
                                oXL.Selection.ShapeRange.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue
                                oXL.Selection.Width = iTT
                                oSht.Cells(iRow, 1).RowHeight = iTT + 2


                                oXL.Cells(iRow, iValue + 2).ColumnWidth = oXL.Selection.Height * 0.162

                            End If
                        Next
                    End If
                End If


            Next
            oXL.ScreenUpdating = True

        End If
        ' Wrapping columns A to Z lets long titles break inside their cells.
        oXL.Columns("A:Z").WrapText = True
        oXL.ScreenUpdating = True

        ' iRow ends equal to the slide count. Rows were written unless CheckBox1 held back the only
        ' slide after the first; then the workbook is closed unsaved.
        If iRow > 2 Or CheckBox1.Checked = False Then
            oXL.Visible = True
        Else
            If bCreated = True Then
                ' Excel is quit only when this handler started it; an instance that was already
                ' running keeps its other workbooks and loses only the new one, closed without
                ' saving.
                oXL.Quit()
            Else
                oXL.ActiveWorkbook.Close(False)
            End If
        End If

        Me.Close()

    End Sub
    Private Sub PPTToExcel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ToolTip1.SetToolTip(TextBox1, "表格会自动分行，设置最合适的宽度，跟幻灯片原有布局有关")
        ToolTip1.SetToolTip(CheckBox1, "把本目录添加到导出内容")
        ToolTip1.SetToolTip(CheckBox2, "把所有文本信息放到一列中")
        ToolTip1.SetToolTip(CheckBox3, "让表格自动分行")
    End Sub
End Class
End Namespace
