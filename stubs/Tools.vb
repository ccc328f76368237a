' Stand-in for the VSTO runtime (Microsoft.Office.Tools, Microsoft.Office.Tools.Ribbon), which no
' registry serves: the add-in base class the host starts, the ribbon factory, and ribbon tabs,
' groups and buttons whose Click the host raises. Only the members the add-in calls.
Namespace Microsoft.Office.Tools

    ''' <summary>The host's factory; it hands out the ribbon factory.</summary>
    Public Class Factory
        Private ReadOnly _ribbonFactory As New Ribbon.RibbonFactory()

        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return _ribbonFactory
        End Function
    End Class

    ''' <summary>Base of the add-in class the host loads: the host sets Application and raises Startup.</summary>
    Public MustInherit Class AddInBase
        Public Event Startup As EventHandler

        Public Property Application As Microsoft.Office.Interop.PowerPoint.Application

        ''' <summary>Called by the host once the add-in is loaded.</summary>
        Public Sub RaiseStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The host asks the add-in for its ribbons after Startup.</summary>
        Public Function GetRibbons() As Ribbon.RibbonBase()
            Return CreateRibbonObjects()
        End Function

        Protected Overridable Function CreateRibbonObjects() As Ribbon.RibbonBase()
            Return New Ribbon.RibbonBase() {}
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Ribbon

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs

        Public ReadOnly Property Control As RibbonControl

        Public Sub New(ByVal control As RibbonControl)
            Me.Control = control
        End Sub
    End Class

    Public Class RibbonPosition
        Public ReadOnly Property OfficeId As String

        Friend Sub New(ByVal officeId As String)
            Me.OfficeId = officeId
        End Sub
    End Class

    Public Class RibbonPositionFactory
        Public Function AfterOfficeId(ByVal officeId As String) As RibbonPosition
            Return New RibbonPosition(officeId)
        End Function
    End Class

    Public Class RibbonFactory
        Public ReadOnly Property RibbonPosition As New RibbonPositionFactory()

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function
    End Class

    ''' <summary>What tabs, groups and buttons share: a name, a label and layout calls.</summary>
    Public MustInherit Class RibbonControl
        Public Property Name As String
        Public Property Label As String
        Public Property Tag As Object
        Private _layoutDepth As Integer

        Public Sub SuspendLayout()
            _layoutDepth += 1
        End Sub

        Public Sub ResumeLayout(ByVal performLayout As Boolean)
            If _layoutDepth > 0 Then _layoutDepth -= 1
        End Sub

        Public Sub PerformLayout()
            _layoutDepth = 0
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonControl

        Public ReadOnly Property Groups As New List(Of RibbonGroup)
        Public Property Position As RibbonPosition
    End Class

    Public Class RibbonGroup
        Inherits RibbonControl

        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonButton
        Inherits RibbonControl

        Public Event Click As EventHandler(Of RibbonControlEventArgs)
        Public Property ControlSize As Microsoft.Office.Core.RibbonControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeRegular
        Public Property OfficeImageId As String
        Public Property Image As System.Drawing.Image
        Public Property ShowImage As Boolean
        Public Property ScreenTip As String
        Public Property SuperTip As String

        ''' <summary>The host raises Click when the button is pressed.</summary>
        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    ''' <summary>A ribbon: its tabs, made through the factory it is given; the host raises Load.</summary>
    Public Class RibbonBase
        Inherits System.ComponentModel.Component

        Public Event Load As EventHandler(Of RibbonUIEventArgs)
        Public ReadOnly Property Factory As RibbonFactory
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Property Name As String
        Public Property RibbonType As String

        Public Sub New(ByVal factory As RibbonFactory)
            Me.Factory = factory
        End Sub

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(ByVal performLayout As Boolean)
        End Sub

        ''' <summary>Called by the host when the ribbon is shown.</summary>
        Public Sub RaiseLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs())
        End Sub

        ''' <summary>Every button on the ribbon's tabs, in order.</summary>
        Public Function Buttons() As List(Of RibbonButton)
            Dim found As New List(Of RibbonButton)
            For Each tab As RibbonTab In Tabs
                For Each group As RibbonGroup In tab.Groups
                    For Each item As RibbonControl In group.Items
                        If TypeOf item Is RibbonButton Then found.Add(DirectCast(item, RibbonButton))
                    Next
                Next
            Next
            Return found
        End Function
    End Class

    ''' <summary>The ribbons of one add-in, each made once, on first request, by its type.</summary>
    Public MustInherit Class RibbonCollectionBase
        Private ReadOnly _ribbons As New List(Of RibbonBase)

        ''' <summary>The factory is the one the ribbons themselves take from the add-in's globals.</summary>
        Protected Sub New(ByVal factory As RibbonFactory)
        End Sub

        Public Function GetRibbon(Of T As {RibbonBase, New})() As T
            For Each ribbon As RibbonBase In _ribbons
                If TypeOf ribbon Is T Then Return DirectCast(ribbon, T)
            Next
            Dim made As New T()
            _ribbons.Add(made)
            Return made
        End Function
    End Class
End Namespace
