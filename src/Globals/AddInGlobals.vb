' Holds shared references to the add-in instance, the Office tools factory and a ribbon
' collection, for use across the project. The add-in and the factory can each be assigned only
' once, and a second assignment throws NotSupportedException. GetRibbon builds the ribbon
' collection from the factory's ribbon factory on first call, so SetFactory must already have run
' by then.
Namespace Globals

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "14.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Partial Friend NotInheritable Class AddInGlobals

    Private Shared _factory As Global.Microsoft.Office.Tools.Factory

    Private Shared _thisAddIn As Global.PPTJingLing.ThisAddIn

    Private Shared _ribbonCollection As Global.OfficeRibbonUi.PresentationRibbonCollection

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so all access goes through
    ''' the shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Shared Property ThisAddIn() As Global.PPTJingLing.ThisAddIn
        Get
            Return _thisAddIn
        End Get
        Set(ByVal value As Global.PPTJingLing.ThisAddIn)
            ' The add-in is set once; any later assignment throws instead of replacing the stored
            ' instance.
            If _thisAddIn Is Nothing Then
                _thisAddIn = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared Function GetFactory() As Global.Microsoft.Office.Tools.Factory
        Return _factory
    End Function

    Friend Shared Sub SetFactory(ByVal factory As Global.Microsoft.Office.Tools.Factory)
        If _factory Is Nothing Then
            _factory = factory
        Else
            Throw New System.NotSupportedException()
        End If
    End Sub

    Friend Shared Function GetRibbon() As Global.OfficeRibbonUi.PresentationRibbonCollection
        ' Built lazily and cached, so later calls return the same collection.
        If _ribbonCollection Is Nothing Then
            _ribbonCollection = New Global.OfficeRibbonUi.PresentationRibbonCollection(_factory.GetRibbonFactory())
        End If
        Return _ribbonCollection
    End Function
End Class
End Namespace
