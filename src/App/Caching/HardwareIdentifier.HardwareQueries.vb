' Reads hardware identifying values through WMI (System.Management) queries and caches each result
' in a pair of shared fields: a Boolean CacheFlagNN that marks the lookup as done and a
' CacheTextNN that holds its text. Every query text and property name comes from
' StringTable.StringTable.GetString, so the string table decides which classes and properties are
' read. The three Find* methods share a two-pass shape. They collect key values from a first
' query, filtering entries as they go, and then match those keys against a second query's results.
' The composite getters build on cached per-part getters, so the processor and board queries run
' at most once even when both composites are called. Most failures are swallowed and become empty
' text rather than exceptions.
Imports Microsoft.VisualBasic
Imports System
Imports System.Management

Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier


    ''' <summary>
    ''' Returns the 14672 value of the first entry from the first query that passes its filters, or
    ''' else the value from a second query whose 14770 value matches a collected key. Later calls
    ''' return whatever CacheText03 holds, even if the first call threw or found nothing.
    ''' </summary>
    Private Shared Function FindMacAddress() As String
        If CacheFlag03 Then
            Return CacheText03
        End If

        ' Set before querying, so a failed or empty lookup is not retried on later calls.
        CacheFlag03 = True

        Try
            Dim alMacAddrs As New ArrayList()
            ' First pass: the query text comes from string entry 14556.
            Dim oMCClass As New ManagementObjectSearcher(StringTable.StringTable.GetString(14556))
            For Each objMO As ManagementObject In oMCClass.[Get]()
                ' Skips entries that lack the 14618 key value or the 14504 value, and entries
                ' whose 14504 value equals either of two excluded texts; only the remaining
                ' entries can give a result or a key.
                If objMO(StringTable.StringTable.GetString(14618)) Is Nothing OrElse objMO(StringTable.StringTable.GetString(14504)) Is Nothing OrElse objMO(StringTable.StringTable.GetString(14504)).ToString() = StringTable.StringTable.GetString(14534) OrElse objMO(StringTable.StringTable.GetString(14504)).ToString() = StringTable.StringTable.GetString(14544) Then
                    Continue For
                End If
                ' flag1 stays True unless the 14460 value equals the 14638 text; an excluded entry
                ' gives neither a direct result nor a key.
                Dim flag1 As Boolean = True

                If objMO(StringTable.StringTable.GetString(14460)) IsNot Nothing AndAlso objMO(StringTable.StringTable.GetString(14460)).ToString() = StringTable.StringTable.GetString(14638) Then
                    flag1 = False
                End If

                If flag1 Then
                    If objMO(StringTable.StringTable.GetString(14672)) IsNot Nothing Then
                        Dim obj As Object = objMO(StringTable.StringTable.GetString(14672))

                        If obj IsNot Nothing Then
                            Dim str As String = obj.ToString().Trim()

                            ' Accepts the value only if the trimmed text is non-empty and the
                            ' untrimmed text does not start with the character of code 31. For
                            ' example, "  X " is cached as "X", while a value made only of spaces
                            ' falls through to the key list.
                            If str <> String.Empty AndAlso obj.ToString()(0) <> Convert.ToChar(31) Then
                                CacheText03 = str.Trim()

                                Return CacheText03
                            End If
                        End If
                    End If

                    ' Reached only when the entry had no usable 14672 value; its 14618 value
                    ' becomes a key for the second pass, and keys keep the order in which they
                    ' were found.
                    alMacAddrs.Add(objMO(StringTable.StringTable.GetString(14618)).ToString())
                End If
            Next objMO
            ' Second pass: one query (entry 14700) whose collection is reused for every key.
            oMCClass = New ManagementObjectSearcher(StringTable.StringTable.GetString(14700))

            Dim objMOC As ManagementObjectCollection = oMCClass.[Get]()

            ' Keys are tried in first-pass order, and the first matching entry with an acceptable
            ' value wins.
            For Each str2 As String In alMacAddrs
                For Each objMO_2 As ManagementObject In objMOC
                    If objMO_2(StringTable.StringTable.GetString(14770)) Is Nothing Then
                        Continue For
                    End If

                    Dim str3 As String = objMO_2(StringTable.StringTable.GetString(14770)).ToString()

                    If str3 = str2 AndAlso objMO_2(StringTable.StringTable.GetString(14672)) IsNot Nothing Then
                        Dim obj As Object = objMO_2(StringTable.StringTable.GetString(14672))

                        ' A matching entry with an empty value, or one starting with code 31, ends
                        ' the inner scan for this key only; the outer loop then tries the next
                        ' key.
                        If obj Is Nothing OrElse obj.ToString() = String.Empty OrElse obj.ToString()(0) = Convert.ToChar(31) Then
                            Exit For
                        End If
                        ' Unlike the first-pass result, this value is trimmed and then every
                        ' occurrence of string entry 13690 is removed.
                        CacheText03 = obj.ToString().Trim().Replace(StringTable.StringTable.GetString(13690), "")

                        Return CacheText03
                    End If
                Next objMO_2
            Next
        Catch
            ' Any exception ends both passes with empty text in the cache; the empty return below
            ' also covers the case where no key matches.
            CacheText03 = ""
        End Try

        Return ""
    End Function
    ''' <summary>
    ''' Same two-pass lookup as FindMacAddress, with its own cache pair and one extra first-pass
    ''' exclusion.
    ''' </summary>
    Private Shared Function FindPhysicalMacAddress() As String
        If CacheFlag04 Then
            Return CacheText04
        End If

        CacheFlag04 = True

        Try
            Dim alMacAddrs As New ArrayList()
            Dim oMCClass As New ManagementObjectSearcher(StringTable.StringTable.GetString(14556))

            For Each objMO As ManagementObject In oMCClass.[Get]()
                If objMO(StringTable.StringTable.GetString(14618)) Is Nothing OrElse objMO(StringTable.StringTable.GetString(14504)) Is Nothing OrElse objMO(StringTable.StringTable.GetString(14504)).ToString() = StringTable.StringTable.GetString(14534) OrElse objMO(StringTable.StringTable.GetString(14504)).ToString() = StringTable.StringTable.GetString(14544) Then
                    Continue For
                End If
                Dim flag1 As Boolean = True

                If objMO(StringTable.StringTable.GetString(14460)) IsNot Nothing AndAlso objMO(StringTable.StringTable.GetString(14460)).ToString() = StringTable.StringTable.GetString(14638) Then
                    flag1 = False
                End If

                ' The extra exclusion: an entry whose upper-cased 14460 value contains the 14780
                ' or the 14804 text is treated like the 14638 case. Such an entry gives neither a
                ' direct result nor a key.
                If flag1 AndAlso objMO(StringTable.StringTable.GetString(14460)) IsNot Nothing Then
                    Dim str As String = objMO(StringTable.StringTable.GetString(14460)).ToString().ToUpper()

                    If str.IndexOf(StringTable.StringTable.GetString(14780)) >= 0 OrElse str.IndexOf(StringTable.StringTable.GetString(14804)) >= 0 Then
                        flag1 = False
                    End If
                End If
                If flag1 Then
                    If objMO(StringTable.StringTable.GetString(14672)) IsNot Nothing Then
                        Dim obj As Object = objMO(StringTable.StringTable.GetString(14672))

                        If obj IsNot Nothing Then
                            Dim str As String = obj.ToString().Trim()

                            If str <> String.Empty AndAlso obj.ToString()(0) <> Convert.ToChar(31) Then
                                CacheText04 = str.Trim()

                                Return CacheText04
                            End If
                        End If
                    End If

                    alMacAddrs.Add(objMO(StringTable.StringTable.GetString(14618)).ToString())
                End If
            Next objMO

            ' The second pass matches FindMacAddress, so the only keys here come from entries that
            ' also passed the extra filter.
            oMCClass = New ManagementObjectSearcher(StringTable.StringTable.GetString(14700))

            Dim objMOC As ManagementObjectCollection = oMCClass.[Get]()

            For Each strVal As String In alMacAddrs
                For Each objMO_2 As ManagementObject In objMOC
                    If objMO_2(StringTable.StringTable.GetString(14770)) Is Nothing Then
                        Continue For
                    End If

                    Dim str2 As String = objMO_2(StringTable.StringTable.GetString(14770)).ToString()

                    If str2 = strVal AndAlso objMO_2(StringTable.StringTable.GetString(14672)) IsNot Nothing Then
                        Dim obj As Object = objMO_2(StringTable.StringTable.GetString(14672))

                        If obj Is Nothing OrElse obj.ToString() = String.Empty OrElse obj.ToString()(0) = Convert.ToChar(31) Then
                            Exit For
                        End If
                        ' Entry 13690 is removed from the result, as in FindMacAddress.
                        CacheText04 = obj.ToString().Trim().Replace(StringTable.StringTable.GetString(13690), "")

                        Return CacheText04
                    End If
                Next objMO_2
            Next
        Catch
            CacheText04 = ""
        End Try

        Return ""
    End Function
    ''' <summary>
    ''' Runs DiskSerialReader.GetDiskSerialNumber once. If it throws, the cache holds the text of
    ''' entry 14826 rather than empty text, and that text is what later calls receive.
    ''' </summary>
    Private Shared Function GetPrimaryIdentifier() As String
        If CacheFlag05 Then
            Return CacheText05
        End If

        CacheFlag05 = True

        Try
            CacheText05 = DiskSerialReader.GetDiskSerialNumber()
        Catch
            CacheText05 = StringTable.StringTable.GetString(14826)
        End Try

        Return CacheText05
    End Function
    ''' <summary>
    ''' A two-pass lookup with no direct first-pass result: each entry that passes the 14618/14504
    ''' filter only adds a key, and any result comes from the second query.
    ''' </summary>
    Private Shared Function FindMacAddressFromConfig() As String
        If CacheFlag06 Then
            Return CacheText06
        End If

        CacheFlag06 = True

        Try
            Dim alMacAddrs As New ArrayList()
            Dim oMCClass As New ManagementObjectSearcher(StringTable.StringTable.GetString(14556))
            For Each objMO As ManagementObject In oMCClass.[Get]()
                If objMO(StringTable.StringTable.GetString(14618)) Is Nothing OrElse objMO(StringTable.StringTable.GetString(14504)) Is Nothing OrElse objMO(StringTable.StringTable.GetString(14504)).ToString() = StringTable.StringTable.GetString(14534) OrElse objMO(StringTable.StringTable.GetString(14504)).ToString() = StringTable.StringTable.GetString(14544) Then
                    Continue For
                End If
                ' Unlike the other two finders, no 14460 test applies here, so each entry that
                ' passes the filter adds a key.
                alMacAddrs.Add(objMO(StringTable.StringTable.GetString(14618)).ToString())
            Next objMO
            oMCClass = New ManagementObjectSearcher(StringTable.StringTable.GetString(14700))

            Dim objMOC As ManagementObjectCollection = oMCClass.[Get]()

            For Each macAddr As String In alMacAddrs
                For Each objMO_2 As ManagementObject In objMOC
                    If objMO_2(StringTable.StringTable.GetString(14770)) Is Nothing Then
                        Continue For
                    End If

                    Dim str As String = objMO_2(StringTable.StringTable.GetString(14770)).ToString()

                    If str = macAddr AndAlso objMO_2(StringTable.StringTable.GetString(14672)) IsNot Nothing Then
                        Dim obj As Object = objMO_2(StringTable.StringTable.GetString(14672))

                        ' The value is trimmed, but entry 13690 is not removed as it is in the
                        ' other finders.
                        If obj IsNot Nothing AndAlso obj.ToString() <> String.Empty AndAlso obj.ToString()(0) <> Convert.ToChar(31) Then
                            CacheText06 = obj.ToString().Trim()

                            Return CacheText06
                        End If

                        ' A match with a rejected value stops the search for this key, and the
                        ' next key is tried.
                        Exit For
                    End If
                Next objMO_2
            Next
        Catch
            CacheText06 = ""
        End Try

        Return ""
    End Function
    ''' <summary>
    ''' Reads property 14260 from the first instance where it is non-empty. It tries a searcher
    ''' query (entry 14860) first and turns to instance enumeration of class 14320 only if that
    ''' whole attempt throws.
    ''' </summary>
    Private Shared Function GetSerialNumber() As String
        If Not CacheFlag07 Then
            Try
                Dim retValue As String = String.Empty
                Dim retStr As String = String.Empty
                Dim searcher As New ManagementObjectSearcher(StringTable.StringTable.GetString(14860))

                Dim mObjectCollection As ManagementObjectCollection = searcher.[Get]()

                For Each mManagementObject As ManagementObject In mObjectCollection.OfType(Of ManagementObject)()
                    If retValue = String.Empty Then
                        ' The per-object Try lets an instance whose property lookup or ToString
                        ' throws be skipped while the loop goes on.
                        Try
                            retValue = mManagementObject(StringTable.StringTable.GetString(14260)).ToString()

                            If retValue.Length = 0 Then
                                retValue = String.Empty
                            Else
                                Exit For
                            End If
                        Catch
                        End Try
                    End If
                Next mManagementObject

                ' Also reached when no instance qualified, so the cache then holds empty text.
                CacheText07 = retValue
            Catch
                ' The fallback runs only when the searcher path throws, not when it merely found
                ' nothing.
                Try
                    Dim retValue As String = String.Empty
                    Dim retStr As String = String.Empty
                    Dim mClass As New ManagementClass(StringTable.StringTable.GetString(14320))
                    Dim mCollection As ManagementObjectCollection = mClass.GetInstances()
                    For Each mObject As ManagementObject In mCollection
                        If retValue = String.Empty Then
                            Try
                                retValue = mObject.Properties(StringTable.StringTable.GetString(14260)).Value.ToString()
                                If retValue.Length = 0 Then
                                    retValue = String.Empty
                                Else
                                    Exit For
                                End If
                            Catch
                            End Try
                        End If
                    Next mObject

                    CacheText07 = retValue
                Catch
                End Try
            End Try
            ' The flag is set after both attempts, whether or not either one produced a value.
            CacheFlag07 = True
        End If

        If (CacheText07 = String.Empty) Then
            CacheText07 = ""
        End If
        Return CacheText07
    End Function
    ''' <summary>
    ''' Returns the 14672 value of the first class 14942 instance with non-empty text. Empty text
    ''' from a failure is cached just like a real value.
    ''' </summary>
    Private Shared Function GetSystemUuid() As String
        If Not CacheFlag08 Then
            Dim retValue As String = String.Empty
            Dim retStr As String = String.Empty
            Try
                If retValue = String.Empty Then
                    Dim mClass As New ManagementClass(StringTable.StringTable.GetString(14942))
                    Dim mCollection As ManagementObjectCollection = mClass.GetInstances()
                    For Each mObject As ManagementObject In mCollection
                        If retValue = String.Empty Then
                            Try
                                ' An instance whose property lookup or Value.ToString throws is
                                ' skipped by the inner catch.
                                retStr = mObject.Properties(StringTable.StringTable.GetString(14672)).Value.ToString()
                                retValue = retStr
                                If retValue.Length = 0 Then
                                    retValue = String.Empty
                                Else
                                    Exit For
                                End If

                            Catch
                            End Try
                        End If
                    Next mObject

                End If

            Catch
            End Try
            ' The cache is filled from retValue outside the Try, so a thrown query still leaves
            ' empty text cached and the flag set.
            CacheText08 = retValue
            CacheFlag08 = True
        End If

        If (CacheText08 = String.Empty) Then
            CacheText08 = ""
        End If
        Return CacheText08
    End Function
    ''' <summary>
    ''' Scans class 14984 instances and takes the 15076 value of the first instance whose 15054
    ''' property converts to True.
    ''' </summary>
    Private Shared Function GetEnabledDeviceSerial() As String
        If Not CacheFlag09 Then
            Try
                Dim retValue As String = String.Empty
                Dim mClass As New ManagementClass(StringTable.StringTable.GetString(14984))
                Dim mCollection As ManagementObjectCollection = mClass.GetInstances()
                For Each mObject As ManagementObject In mCollection
                    ' Stops the scan once a value is set. A value that turns empty after 15100 is
                    ' removed leaves retValue empty, so the scan goes on to the next instance.
                    If retValue <> String.Empty Then
                        Exit For
                    End If
                    Try
                        ' CBool throws when the 15054 value cannot convert; the inner catch then
                        ' skips that instance.
                        If mObject(StringTable.StringTable.GetString(15054)) IsNot Nothing AndAlso CBool(mObject(StringTable.StringTable.GetString(15054))) = True AndAlso mObject(StringTable.StringTable.GetString(15076)) IsNot Nothing Then
                            retValue = mObject(StringTable.StringTable.GetString(15076)).ToString()
                            ' Removes every occurrence of entry 15100 from the value, with no
                            ' trimming or case change.
                            retValue = retValue.Replace(StringTable.StringTable.GetString(15100), "")
                        End If

                    Catch
                    End Try
                Next mObject

                CacheText09 = retValue
            Catch
            End Try
            CacheFlag09 = True
        End If

        If (CacheText09 = String.Empty) Then
            CacheText09 = ""
        End If
        Return CacheText09
    End Function
    ''' <summary>
    ''' Prefers MacAddressReader.GetMacAddress. Only when that returns empty text does it scan class
    ''' 14984, as GetEnabledDeviceSerial does.
    ''' </summary>
    Private Shared Function GetDeviceSerialWithFallback() As String
        If Not CacheFlag10 Then
            Try
                ' An exception here or in the scan skips the assignment to CacheText10, but the
                ' flag below is still set, so the lookup is not retried.
                Dim retValue As String = MacAddressReader.GetMacAddress()

                If retValue.Length = 0 Then
                    retValue = String.Empty
                    Dim mClass As New ManagementClass(StringTable.StringTable.GetString(14984))
                    Dim mCollection As ManagementObjectCollection = mClass.GetInstances()
                    For Each mObject As ManagementObject In mCollection
                        If retValue <> String.Empty Then
                            Exit For
                        End If
                        Try
                            ' Unlike GetEnabledDeviceSerial, the raw 15076 value must be
                            ' non-empty, and it is upper-cased before entry 15100 is removed.
                            If mObject(StringTable.StringTable.GetString(15054)) IsNot Nothing AndAlso CBool(mObject(StringTable.StringTable.GetString(15054))) = True AndAlso mObject(StringTable.StringTable.GetString(15076)) IsNot Nothing AndAlso mObject(StringTable.StringTable.GetString(15076)).ToString().Length > 0 Then
                                retValue = mObject(StringTable.StringTable.GetString(15076)).ToString().ToUpper()
                                retValue = retValue.Replace(StringTable.StringTable.GetString(15100), "")
                            End If

                        Catch
                        End Try
                    Next mObject
                End If

                CacheText10 = retValue
            Catch
            End Try
            CacheFlag10 = True
        End If

        If (CacheText10 = String.Empty) Then
            CacheText10 = ""
        End If
        Return CacheText10
    End Function
    ''' <summary>
    ''' Joins the cached processor and board values with the 14354 separator. With parts "A" and "B"
    ''' and separator S, the result is "A" + S + "B"; when both parts are empty the cache still
    ''' holds S.
    ''' </summary>
    Private Shared Function GetCompositeId() As String
        If Not CacheFlag11 Then
            Try
                ' Both getters catch their own query failures, so this concatenation normally
                ' completes even when WMI fails.
                CacheText11 = GetProcessorId() + StringTable.StringTable.GetString(14354) + GetBoardSerial()
            Catch
            End Try
            CacheFlag11 = True
        End If

        If CacheText11 = String.Empty Then
            CacheText11 = ""
        End If
        Return CacheText11
    End Function

    ''' <summary>
    ''' Same as GetCompositeId with the device name added after a second separator, giving three
    ''' parts and two separators even when every part is empty.
    ''' </summary>
    Private Shared Function GetFullHardwareId() As String
        If Not CacheFlag12 Then
            Try
                CacheText12 = GetProcessorId() + StringTable.StringTable.GetString(14354) + GetBoardSerial() + StringTable.StringTable.GetString(14354) + GetCachedDeviceName()
            Catch
            End Try
            CacheFlag12 = True
        End If

        If CacheText12 = String.Empty Then
            CacheText12 = ""
        End If

        Return CacheText12
    End Function

    ''' <summary>
    ''' Caches on first call. QueryProcessorId catches its own failures, so the flag is set even
    ''' when the query fails.
    ''' </summary>
    Private Shared Function GetProcessorId() As String
        If Not CacheFlag13 Then
            CacheText13 = QueryProcessorId()
            CacheFlag13 = True
        End If

        Return CacheText13
    End Function


    ''' <summary>
    ''' Enumerates class 14090 and returns the first non-empty 15106 value, or empty text when no
    ''' instance has one or the query throws.
    ''' </summary>
    Private Shared Function QueryProcessorId() As String
        Try
            Dim stDate As String = String.Empty

            Dim stTime As String = String.Empty
            Dim mClass As New ManagementClass(StringTable.StringTable.GetString(14090))

            Dim mCollection As ManagementObjectCollection = mClass.GetInstances()

            For Each mObject As ManagementObject In mCollection
                Try
                    ' A property lookup or ToString that throws is caught per instance, so one bad
                    ' instance does not end the scan.
                    If mObject.Properties(StringTable.StringTable.GetString(15106)) IsNot Nothing AndAlso mObject.Properties(StringTable.StringTable.GetString(15106)).Value IsNot Nothing AndAlso stDate = String.Empty Then
                        stDate = mObject.Properties(StringTable.StringTable.GetString(15106)).Value.ToString()

                        If stDate.Length = 0 Then
                            stDate = String.Empty
                        Else
                            Exit For
                        End If
                    End If

                Catch
                End Try
            Next mObject

            ' An empty value from any instance is normalised here to the same empty text returned
            ' on failure.
            If stDate = String.Empty Then
                stDate = ""
            End If

            Return stDate

        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Caches the board query once, as GetProcessorId does for its own query.
    ''' </summary>
    Private Shared Function GetBoardSerial() As String
        If Not CacheFlag14 Then
            CacheText14 = QueryBoardSerial()
            CacheFlag14 = True
        End If

        Return CacheText14
    End Function

    ''' <summary>
    ''' Same scan as QueryProcessorId over the same class 14090 but reading property 14006; the
    ''' class is enumerated again rather than shared.
    ''' </summary>
    Private Shared Function QueryBoardSerial() As String
        Try
            Dim stDate As String = String.Empty

            Dim stTime As String = String.Empty
            Dim mClass As New ManagementClass(StringTable.StringTable.GetString(14090))

            Dim mCollection As ManagementObjectCollection = mClass.GetInstances()

            For Each mObject As ManagementObject In mCollection
                Try
                    If stDate = String.Empty AndAlso mObject.Properties(StringTable.StringTable.GetString(14006)) IsNot Nothing AndAlso mObject.Properties(StringTable.StringTable.GetString(14006)).Value IsNot Nothing Then
                        stDate = mObject.Properties(StringTable.StringTable.GetString(14006)).Value.ToString()

                        If stDate.Length = 0 Then
                            stDate = String.Empty
                        Else
                            Exit For
                        End If
                    End If

                Catch
                End Try
            Next mObject

            If stDate = String.Empty Then
                stDate = ""
            End If

            Return stDate
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Caches the device-name query once; it feeds the last part of GetFullHardwareId.
    ''' </summary>
    Private Shared Function GetCachedDeviceName() As String
        If Not CacheFlag15 Then
            CacheText15 = QueryDeviceName()
            CacheFlag15 = True
        End If

        Return CacheText15
    End Function

    ''' <summary>
    ''' A third scan of class 14090, reading property 14672, with the same first-non-empty rule and
    ''' empty text on failure.
    ''' </summary>
    Private Shared Function QueryDeviceName() As String
        Try
            Dim stDate As String = String.Empty

            Dim stTime As String = String.Empty
            Dim mClass As New ManagementClass(StringTable.StringTable.GetString(14090))

            Dim mCollection As ManagementObjectCollection = mClass.GetInstances()

            For Each mObject As ManagementObject In mCollection
                Try
                    ' The stDate test comes first, so the property is not read again once a value
                    ' has been found.
                    If stDate = String.Empty AndAlso mObject.Properties(StringTable.StringTable.GetString(14672)) IsNot Nothing AndAlso mObject.Properties(StringTable.StringTable.GetString(14672)).Value IsNot Nothing Then
                        stDate = mObject.Properties(StringTable.StringTable.GetString(14672)).Value.ToString()

                        If stDate.Length = 0 Then
                            stDate = String.Empty
                        Else
                            Exit For
                        End If
                    End If

                Catch
                End Try
            Next mObject

            If stDate = String.Empty Then
                stDate = ""
            End If

            Return stDate

        Catch
            Return ""
        End Try
    End Function
End Class
End Namespace
