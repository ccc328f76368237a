Imports System.Windows.Forms
Imports Microsoft.Office.Interop.PowerPoint
Imports Xunit

' Dialogs and the shared host are process-wide: the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the add-in once in the stand-in host, as the host program does, and gives each test a
''' fresh presentation and a ribbon made behind the licence check.
''' </summary>
Friend Module TestHost
    Private _addIn As PPTJingLing.ThisAddIn

    Friend ReadOnly Property AddIn As PPTJingLing.ThisAddIn
        Get
            If _addIn Is Nothing Then
                _addIn = New PPTJingLing.ThisAddIn(New Microsoft.Office.Tools.Factory()) With {.Application = New Microsoft.Office.Interop.PowerPoint.Application()}
                _addIn.RaiseStartup()
            End If
            Return _addIn
        End Get
    End Property

    Friend ReadOnly Property App As Microsoft.Office.Interop.PowerPoint.Application
        Get
            Return AddIn.Application
        End Get
    End Property

    ''' <summary>Closes what earlier tests left open and opens a new presentation of the given slides' texts.</summary>
    Friend Function NewPresentation(ParamArray titles As String()) As Presentation
        For Each p As Presentation In App.Presentations.Cast(Of Presentation).ToList()
            p.Close()
        Next
        Microsoft.Office.Core.FileDialog.ClearAnswers()
        Dim pres As Presentation = App.Presentations.Add()
        For Each t As String In titles
            pres.Slides.Add(pres.Slides.Count + 1, PpSlideLayout.ppLayoutTitle).Shapes(1).TextFrame.TextRange.Text = t
        Next
        Return pres
    End Function

    Friend Function NewRibbon() As PPTJingLing.Ribbon1
        Dim started As PPTJingLing.ThisAddIn = AddIn
        Dim ribbon As New PPTJingLing.Ribbon1()
        ribbon.RaiseLoad()
        Return ribbon
    End Function

    Friend Sub Click(ByVal ribbon As PPTJingLing.Ribbon1, ByVal buttonName As String)
        ribbon.Buttons().Single(Function(b) b.Name = buttonName).PerformClick()
    End Sub

    Friend Function TempFolder() As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "pptjl-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Return dir & IO.Path.DirectorySeparatorChar
    End Function
End Module

''' <summary>
''' Answers the MsgBox and InputBox dialogs a step opens: a Windows Forms timer on the test's thread
''' finds each open dialog, notes its title and text, types the next answer into an InputBox and
''' confirms it. With no answer left an InputBox is cancelled.
''' </summary>
Friend Class DialogAnswerer
    Implements IDisposable

    Private ReadOnly _timer As New Timer() With {.Interval = 50}
    Private ReadOnly _answers As Queue(Of String)
    Friend ReadOnly Seen As New List(Of String)

    Friend Sub New(ParamArray answers As String())
        _answers = New Queue(Of String)(answers)
        AddHandler _timer.Tick, AddressOf Tick
        _timer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible OrElse Not f.Modal Then Continue For
            Dim box As TextBox = Controls(f).OfType(Of TextBox)().FirstOrDefault()
            Seen.Add(f.Text & ": " & MessageOf(f))
            If box IsNot Nothing Then
                If _answers.Count = 0 Then
                    f.DialogResult = DialogResult.Cancel
                    Continue For
                End If
                box.Text = _answers.Dequeue()
            End If
            f.DialogResult = DialogResult.OK
        Next
    End Sub

    Private Shared Function Controls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
    End Function

    ''' <summary>The dialog's message: its labels' text, or the text a message box draws itself.</summary>
    Private Shared Function MessageOf(ByVal f As Form) As String
        Dim labels As String = String.Join(" ", Controls(f).OfType(Of Label)().Select(Function(l) l.Text))
        If labels <> "" Then Return labels
        Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field Is Nothing, "", CStr(field.GetValue(f)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class
