' Part of the Office host stand-in (stubs/): the one clipboard the PowerPoint, Word and Excel
' stand-ins share, and the stand-in's own plain text file format, which presentations, documents
' and workbooks open from and save to, whatever the file's extension.
Imports System.IO
Imports System.Text
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

''' <summary>
''' Content is held in this process only, not on the system clipboard that Office uses, so other
''' programs never see what is copied here.
''' </summary>
Friend Module OfficeClipboard
    ''' <summary>What was copied last: slides, shapes or text.</summary>
    Friend Content As Object
End Module

Friend Module Persistence
    Private Const PresentationHeader As String = "STAND-IN PRESENTATION 1"

    Friend Function Encode(ByVal text As String) As String
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(If(text, "")))
    End Function

    Friend Function Decode(ByVal field As String) As String
        Return Encoding.UTF8.GetString(Convert.FromBase64String(field))
    End Function

    ''' <summary>The lines of a stand-in file, after checking its first line names the kind expected.</summary>
    Friend Function ReadBody(ByVal path As String, ByVal header As String) As String()
        Dim lines As String() = File.ReadAllLines(path, Encoding.UTF8)
        If lines.Length = 0 OrElse lines(0) <> header Then Throw New IOException("Not a file this program can open: " & path)
        Return lines.Skip(1).ToArray()
    End Function

    ''' <summary>
    ''' This writes the stub's text format whatever the extension, which PowerPoint cannot open,
    ''' keeping of each shape only type, name, place, size, text, image, media file and click link.
    ''' </summary>
    Friend Sub SavePresentation(ByVal p As Presentation, ByVal path As String)
        Dim sb As New StringBuilder()
        sb.AppendLine(PresentationHeader)
        sb.AppendLine("PAGE" & vbTab & p.PageSetup.SlideWidth & vbTab & p.PageSetup.SlideHeight)
        For Each s As Slide In p.Slides
            sb.AppendLine("SLIDE" & vbTab & CInt(s.Layout) & vbTab & s.NextShapeId)
            For Each sh As Shape In s.Shapes
                Dim link As Hyperlink = sh.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink
                sb.AppendLine(String.Join(vbTab, "SHAPE", CInt(sh.Type), Encode(sh.Name), sh.Left, sh.Top, sh.Width, sh.Height,
                    Encode(sh.Text), If(sh.PictureData Is Nothing, "", Convert.ToBase64String(sh.PictureData)),
                    Encode(sh.MediaFile), Encode(link.Address), Encode(link.SubAddress)))
            Next
        Next
        File.WriteAllText(path, sb.ToString(), Encoding.UTF8)
    End Sub

    Friend Sub LoadPresentation(ByVal p As Presentation, ByVal path As String)
        Dim slide As Slide = Nothing
        For Each line As String In ReadBody(path, PresentationHeader)
            Dim f As String() = line.Split(ControlChars.Tab)
            Select Case f(0)
                Case "PAGE"
                    p.PageSetup.SlideWidth = CSng(f(1))
                    p.PageSetup.SlideHeight = CSng(f(2))
                Case "SLIDE"
                    slide = New Slide(p, CType(CInt(f(1)), PpSlideLayout)) With {.NextShapeId = CInt(f(2))}
                    p.Slides.Insert(p.Slides.Count + 1, slide)
                Case "SHAPE"
                    Dim sh As New Shape(slide, CType(CInt(f(1)), MsoShapeType)) With {
                        .Name = Decode(f(2)), .Left = CSng(f(3)), .Top = CSng(f(4)), .Width = CSng(f(5)), .Height = CSng(f(6)),
                        .Text = Decode(f(7)), .PictureData = If(f(8) = "", Nothing, Convert.FromBase64String(f(8)))}
                    Dim media As String = Decode(f(9))
                    If media <> "" Then sh.MediaFile = media
                    sh.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.Address = Decode(f(10))
                    sh.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.SubAddress = Decode(f(11))
                    slide.Shapes.Append(sh)
            End Select
        Next
    End Sub
End Module
