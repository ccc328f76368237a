' Stand-in for Microsoft Office Document Imaging's text recognition (MODI.Document), outside code
' this machine lacks. It carries MODI's ProgId, so VB's CreateObject finds it, and hands the
' recognition on to Debian's tesseract-ocr in the system's languages here, Simplified Chinese
' with English. Only the members the add-in calls: Create, OCR, Images(0).Layout.Text.
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace MODI

    <ProgId("MODI.Document")>
    Public Class Document
        Private _fileName As String
        Public ReadOnly Property Images As New Images()

        ''' <summary>Opens the picture file; it becomes the document's one image.</summary>
        Public Sub Create(ByVal FileOpen As String)
            If Not File.Exists(FileOpen) Then Throw New FileNotFoundException("The picture was not found.", FileOpen)
            _fileName = Path.GetFullPath(FileOpen)
            Images.Clear()
            Images.Add(New Image())
        End Sub

        ''' <summary>Recognises the text of the picture; its image's Layout then holds it.</summary>
        Public Sub OCR()
            Dim info As New ProcessStartInfo("tesseract", """" & _fileName & """ stdout -l chi_sim+eng") With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True,
                .StandardOutputEncoding = Encoding.UTF8, .CreateNoWindow = True}
            Using p As Process = Process.Start(info)
                Dim errors = p.StandardError.ReadToEndAsync()
                Dim text As String = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New IOException("tesseract could not read the picture: " & errors.Result)
                Images(0).RecognisedLayout = New Layout(text.TrimEnd(ControlChars.FormFeed))
            End Using
        End Sub
    End Class

    ''' <summary>The document's images, counted from 0.</summary>
    Public Class Images
        Inherits List(Of Image)
    End Class

    Public Class Image
        Friend RecognisedLayout As Layout

        ''' <summary>Nothing until OCR has run.</summary>
        Public ReadOnly Property Layout As Layout
            Get
                Return RecognisedLayout
            End Get
        End Property
    End Class

    Public Class Layout
        Public ReadOnly Property Text As String

        Friend Sub New(ByVal text As String)
            Me.Text = text
        End Sub
    End Class
End Namespace
