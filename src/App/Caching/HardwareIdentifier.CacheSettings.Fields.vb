Imports System.Drawing

Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier
    Partial Friend NotInheritable Class CacheSettings
        ''' <summary>
        ''' Every field starts with the value given by its initializer, and each instance gets its
        ''' own lists, tables and objects.
        ''' </summary>
        Public IsReady As Boolean
        Public IsActive As Boolean = True
        Public IsHidden As Boolean
        ''' <summary>
        ''' The constructor adds one entry, so a new instance has Messages.Count = 1, not 0.
        ''' </summary>
        Public Messages As New List(Of String)
        Public Warnings As New List(Of String)
        Public IsEncrypted As Boolean = True
        Public IsLocked As Boolean
        Public CompanyName As String = ""
        Public CustomerName As String = ""
        Public ContactEmail As String = ""
        Public Footer As String = ""
        Public Header As String = ""
        Public ShowBorder As Boolean = True
        Public Caption As String = ""
        Public IsSelected As Boolean
        Public IsVisible As Boolean
        Public IsEnabled As Boolean
        Public AllowCopy As Boolean = True
        Public IsDirty As Boolean
        Public IsEditable As Boolean
        Public AllowSorting As Boolean = True
        Public IsExpanded As Boolean
        Public IsRequired As Boolean
        Public IsFixed As Boolean
        Public AllowResize As Boolean = True
        Public IsMultiline As Boolean
        Public IsReadOnly As Boolean
        Public IsChecked As Boolean
        Public HasChanges As Boolean
        Public IsPinned As Boolean
        Public IsHighlighted As Boolean
        Public IsCollapsed As Boolean
        Public IsDragging As Boolean
        Public IsFocused As Boolean
        Public IsSearchable As Boolean
        Public AllowExport As Boolean = True
        Public AllowPrint As Boolean = True
        Public IsSorted As Boolean
        Public IsGrouped As Boolean
        Public IsFiltered As Boolean
        Public IsSelectable As Boolean
        Public IsOpen As Boolean
        Public IsMarked As Boolean
        Public ShowGrid As Boolean = True
        Public IsTruncated As Boolean
        Public ShowToolbar As Boolean = True
        Public IsTransparent As Boolean
        Public IsAnimated As Boolean
        Public IsCompact As Boolean
        Public FontSize As Integer = 9
        Public IsBold As Boolean
        Public ShowHeader As Boolean = True
        Public HelpPath As String = ""
        Public Placeholder As String = ""
        Public Prompt As String = "Vamos!誔臨A丟住"
        Public IsAutoSize As Boolean
        Public IsWrapped As Boolean
        Public IsNumeric As Boolean
        Public IsLoaded As Boolean
        Public IsSaved As Boolean
        Public ShowLegend As Boolean = True
        Public ShowStatus As Boolean = True
        Public ShowSummary As Boolean = True
        Friend Activation As New ActivationState
        Public BaseUrl As String = ""
        Public UserName As String = ""
        Public Email As String = ""
        Public LicenseOwner As String = ""
        Public IsPublic As Boolean
        Public Address As String = ""
        Public City As String = ""
        Public Country As String = "曀MC遻教婨,充凯PH"
        Public PostalCode As String = "擁抱設計適合network드online同活動"
        Public LogEnabled As Boolean = True
        Public IsCaching As Boolean = True
        Public IsArchived As Boolean
        Public IsSecure As Boolean = True
        Public IsBuffered As Boolean = True
        Public IsPooled As Boolean = True
        Public IsBackground As Boolean
        ''' <summary>
        ''' CreatedAt and IssueDate each read local time when the instance is built, so they can
        ''' differ by a few ticks.
        ''' </summary>
        Public CreatedAt As Date = DateTime.Now
        Public StoragePath As String = ""
        Public IsConnected As Boolean
        Public AllowOffline As Boolean = True
        Public CheckClock As Boolean = True
        Public CheckRegistry As Boolean = True
        Public IsStrict As Boolean
        Public IsCaseSensitive As Boolean
        Public MaxRetries As Integer = 5
        ''' <summary>
        ''' Starts at -1, which lies outside any zero-based range, so it selects nothing until set.
        ''' </summary>
        Public SelectedIndex As Integer = -1
        Public IsTrial As Boolean
        ''' <summary>
        ''' With no initializer, Policy and Eviction start at the enum's zero value.
        ''' </summary>
        Public Policy As LicenseEnums.ExpiryPolicy
        Public TimeoutSeconds As Integer = 14
        Public MaxItems As Integer = 10
        Public FormatVersion As Integer = 10
        Public GracePeriod As Integer = 5
        Public IsCacheEnabled As Boolean = True
        Public ServerName As String = "https://www.ixsaria.com/talk.html"
        Public Suffix As String = ""
        Public IsNotified As Boolean = True
        Public IsScrollable As Boolean = True
        Public IsPaged As Boolean = True
        ''' <summary>
        ''' These address defaults carry non-ASCII characters in their paths, so anything that
        ''' builds a request from them must percent-encode those characters.
        ''' </summary>
        Public LocaleName As String = "https://www.ixsaria.com/ppt/templates/鴻運大展圕徽脏飽滿"
        Public Format As String = "https://www.ixsaria.com/ppt/templates/虎狀元喜迎新春头字说明1地球儿到3页"
        Public Separator As String = "https://www.ixsaria.com/ppt/templates/茯鴻運當頭按.rar"
        Public Prefix As String = "https://www.ixsaria.com/ppt/templates/新書發佈會-虎年吉祥form逐張逐行現.rar"
        Public Extension As String = "https://www.ixsaria.com/ppt/templates/根據案例集顯示怎樣舉辦好一個發現best符合潮流的旅行社勞動-left畫面-底.rar"
        Public ContentType As String = "https://www.ixsaria.com/ppt/templates/鳥叫聲day使用的展館精神病.rar"
        Public BackColor As Color = System.Drawing.Color.White
        ''' <summary>
        ''' The three-argument FromArgb sets alpha to 255, giving an opaque colour with RGB 157,
        ''' 211, 252.
        ''' </summary>
        Public ForeColor As Color = System.Drawing.Color.FromArgb(&H9D, &HD3, &HFC)
        Public IsSealed As Boolean = True
        ''' <summary>
        ''' Digest and Buffer start as empty arrays, not Nothing, so Length reads 0 without a null
        ''' check.
        ''' </summary>
        Public Digest() As Byte = {}
        Public Document As New CacheStatistics
        Public Notes As String = "鳥叫聲day使用的展館精神病.ppt"
        Public IssueDate As Date = DateTime.Now
        Public Level As Integer = 1
        ''' <summary>
        ''' The Hashtable holds keys and values as Object, so readers must cast them.
        ''' </summary>
        Public Properties As New Hashtable()
        Public IsInitialized As Boolean
        Friend Buffer() As Byte = {}

        Sub New()
            Messages.Add("Yn0q5Q634Tf")
        End Sub

        ''' <summary>
        ''' Does nothing when Activation or its pages are Nothing. It relies on GetPages returning
        ''' the same collection on both calls.
        ''' </summary>
        Friend Sub ClearPages()
            If Me.Activation IsNot Nothing AndAlso Me.Activation.GetPages() IsNot Nothing Then
                Me.Activation.GetPages().Clear()
            End If
        End Sub
    End Class
End Class
End Namespace
