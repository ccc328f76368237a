' Scales picture files chosen in the host's file picker and saves the copies, under their original
' names, into a separate folder picked next. The combo box supplies the percentage and is preset
' to 50 on load. For each file the format is chosen from its extension, then the image is loaded,
' redrawn at the new size, saved, and both bitmaps are disposed.
Imports System.Drawing
Imports System.Drawing.Imaging
Namespace PPTJingLing
Public Class PicResize

    Private Sub PicResize_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ComboBox1.Text = "50"
        ComboBox1.Items.AddRange(New Object() {"5", "10", "20", "30", "40", "50", "60", "80", "100", "50", "120", "150", "180", "200"})
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The form stops being topmost so the host's dialogs can show above it; cancelling the
        ' folder picker restores it.
        TopMost = False
        Dim imageFormat As ImageFormat
        Dim img As System.Drawing.Image
        Dim i As Integer
        Dim scale As Double
        Dim k As Integer
        Dim wholePath As String
        Dim pptsPath As Object
        With Globals2.PowerPointHost.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFilePicker)
            .ButtonName = "选择"
            .Title = "选择缩放的图片"
            .AllowMultiSelect = True
            .Filters.Add("图片", "*.jpg; *.jpeg; *.png; *.gif; *.bmp; *.icon", 1)
            If .Show Then
                pptsPath = .SelectedItems
                ' SelectedItems is 1-based, so the loop below runs 0 to Count-1 and reads item
                ' i+1.
                k = .SelectedItems.Count - 1
            Else
                Return
            End If
        End With
        With Globals2.PowerPointHost.FileDialog(Microsoft.Office.Core.MsoFileDialogType.msoFileDialogFolderPicker)
            .AllowMultiSelect = False
            .Title = "选择保存文件夹"
            If .Show Then
                wholePath = .SelectedItems(1)
                ' A trailing separator lets names be appended and matches the folder form compared
                ' below.
                wholePath &= IIf(Strings.Right(wholePath, 1) = IO.Path.DirectorySeparatorChar, "", IO.Path.DirectorySeparatorChar)
                ' Removing the Dir file name from the first selected path leaves its folder with a
                ' trailing separator. Saving there would replace the originals, since the copies
                ' keep their names.
                If (wholePath = Strings.Left(pptsPath(1).ToString, Len(pptsPath(1).ToString) - Len(Dir(pptsPath(1).ToString)))) Then
                    MsgBox("无法再原文件夹中缩放图片！请更改输入目标文件夹路径", vbInformation, "提醒")
                    Return
                End If
            Else
                TopMost = True
                Return
            End If
        End With
        For i = 0 To k
            scale = Val(ComboBox1.Text)
            ' Values above 3 count as percentages and smaller ones as factors. "50" gives 0.5, so
            ' 800×600 becomes 400×300, while "2" doubles the size.
            If scale > 3 Then
                scale = scale / 100
            End If
            ' Only the last three characters are compared, so "jpeg" matches "peg". Any other
            ' extension, ".icon" included, is saved as Icon.
            Select Case (LCase(Strings.Right(pptsPath(i + 1), 3)))
                Case "jpg", "peg"
                    imageFormat = ImageFormat.Jpeg
                Case "png"
                    imageFormat = ImageFormat.Png
                Case "bmp"
                    imageFormat = ImageFormat.Bmp
                Case "gif"
                    imageFormat = ImageFormat.Gif
                Case Else
                    imageFormat = ImageFormat.Icon
            End Select
            img = System.Drawing.Image.FromFile(pptsPath(i + 1))
            Dim newImage As New Bitmap(img, img.Width * scale, img.Height * scale)
            newImage.Save(wholePath & Dir(pptsPath(i + 1).ToString), imageFormat)
            newImage.Dispose()
            img.Dispose()
        Next
        MsgBox("图片缩放完毕！", vbInformation, "提醒")
        ' After the loop, i is k+1, the last selected item, so Explorer gets the path of the last
        ' saved copy.
        Shell("Explorer.exe " & Chr(34) & wholePath & Dir(pptsPath(i).ToString) & Chr(34), AppWinStyle.MaximizedFocus)
        Me.Close()
    End Sub

End Class
End Namespace
