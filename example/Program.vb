Imports Microsoft.Office.Interop.PowerPoint

''' <summary>
''' The example host: it does PowerPoint's part and no more. It opens the presentation named on the
''' command line (a new one when the file is missing), loads the add-in, starts it, asks it for its
''' ribbons, presses the button named, and saves the presentation. File dialogs the button opens
''' answer with the paths given after the button's name, one argument per dialog ("a.png;b.png").
''' </summary>
Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.WriteLine("usage: ExampleHost.exe PRESENTATION BUTTON [DIALOG-ANSWER ...]")
            Return 2
        End If
        Dim app As New Application()
        Dim pres As Presentation
        If IO.File.Exists(args(0)) Then
            pres = app.Presentations.Open(args(0))
        Else
            pres = app.Presentations.Add()
            pres.Slides.Add(1, PpSlideLayout.ppLayoutTitle)
            pres.SaveAs(args(0))
        End If
        For Each answer As String In args.Skip(2)
            Microsoft.Office.Core.FileDialog.QueueAnswer(answer.Split(";"c))
        Next
        Console.WriteLine("Presentation: " & pres.FullName & " (" & pres.Slides.Count & " slides)")

        Dim addIn As New PPTJingLing.ThisAddIn(New Microsoft.Office.Tools.Factory()) With {.Application = app}
        addIn.RaiseStartup()
        Console.WriteLine("Add-in started.")
        Dim ribbons As Microsoft.Office.Tools.Ribbon.RibbonBase()
        Try
            ribbons = addIn.GetRibbons()
        Catch ex As Exception
            Console.WriteLine("The add-in's ribbons were refused: " & If(ex.InnerException, ex).GetType().Name & ": " & If(ex.InnerException, ex).Message)
            Return 1
        End Try
        For Each ribbon As Microsoft.Office.Tools.Ribbon.RibbonBase In ribbons
            ribbon.RaiseLoad()
            For Each button As Microsoft.Office.Tools.Ribbon.RibbonButton In ribbon.Buttons()
                If button.Name = args(1) OrElse button.Label = args(1) Then
                    Console.WriteLine("Pressing " & button.Name & " (" & button.Label & ")")
                    button.PerformClick()
                    pres.Save()
                    Console.WriteLine("Saved " & pres.FullName & " (" & pres.Slides.Count & " slides)")
                    Return 0
                End If
            Next
        Next
        Console.WriteLine("No button is named " & args(1) & ".")
        Return 2
    End Function
End Module
