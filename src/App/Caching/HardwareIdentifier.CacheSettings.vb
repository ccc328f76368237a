Imports System.IO

Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier

    Partial Friend NotInheritable Class CacheSettings

        Private Const SettingsEntryName As String = "Settings"

        ''' <summary>
        ''' The settings themselves as one entry, the way ToTree writes a licence: the activation
        ''' key, the licence file name or pattern, whether licence files are encrypted, and the
        ''' path fields that LoadFromFile resolves. pretty gives each field a comment; encoded
        ''' writes the key as 96 decimal digits instead of "base64key|xmlkey". Load reads both.
        ''' </summary>
        Public Function BuildReport(ByVal pretty As Boolean, ByVal encoded As Boolean) As CacheStatistics
            Dim report As New CacheStatistics
            Dim entry As New HardwareEntry(SettingsEntryName)

            If encoded Then
                entry.SetValue("Activation", BytesToDecimalString(Activation.GetBytes()), If(pretty, "Activation key: three decimal digits a byte", ""))
            Else
                entry.SetValue("Activation", Activation.GetKeyData(), If(pretty, "Activation key: base64key|xmlkey", ""))
            End If
            entry.SetValue("UserName", UserName, If(pretty, "Licence file name, or a pattern to search for", ""))
            entry.SetValue("IsEncrypted", IsEncrypted.ToString(), If(pretty, "Whether licence files are encrypted", ""))

            Dim pathComment As String = If(pretty, "A path, relative to this file when saved so", "")
            entry.SetValue("LicenseOwner", LicenseOwner, pathComment)
            entry.SetValue("CompanyName", CompanyName, pathComment)
            entry.SetValue("CustomerName", CustomerName, pathComment)
            entry.SetValue("ContactEmail", ContactEmail, pathComment)
            entry.SetValue("HelpPath", HelpPath, pathComment)
            entry.SetValue("Prompt", Prompt, pathComment)

            report.GetEntries().Add(entry)
            Return report
        End Function

        ''' <summary>
        ''' Reads back what BuildReport wrote. A field the document lacks keeps its current value;
        ''' a document without the settings entry throws.
        ''' </summary>
        Public Sub Load(ByVal document As CacheStatistics)
            Dim entry As HardwareEntry = document.Sections.GetSection(SettingsEntryName)
            If entry Is Nothing Then Throw New InvalidDataException("The document has no " & SettingsEntryName & " entry.")

            If entry.GetValue("Activation") IsNot Nothing Then Activation.SetKey(entry.GetValue("Activation"))
            If entry.GetValue("IsEncrypted") IsNot Nothing Then IsEncrypted = Boolean.Parse(entry.GetValue("IsEncrypted"))
            UserName = ValueOr(entry, "UserName", UserName)
            LicenseOwner = ValueOr(entry, "LicenseOwner", LicenseOwner)
            CompanyName = ValueOr(entry, "CompanyName", CompanyName)
            CustomerName = ValueOr(entry, "CustomerName", CustomerName)
            ContactEmail = ValueOr(entry, "ContactEmail", ContactEmail)
            HelpPath = ValueOr(entry, "HelpPath", HelpPath)
            Prompt = ValueOr(entry, "Prompt", Prompt)
        End Sub

        Private Shared Function ValueOr(ByVal entry As HardwareEntry, ByVal name As String, ByVal current As String) As String
            If entry.GetValue(name) Is Nothing Then Return current
            Return entry.GetValue(name)
        End Function
    End Class

    Friend NotInheritable Class LicenseEnums

        Private Sub New()
        End Sub

        ''' <summary>
        ''' How a licence runs out. A licence that names no policy, or one unknown here, gets
        ''' Trial_Days.
        ''' </summary>
        Friend Enum ExpiryPolicy
            Trial_Days
        End Enum
    End Class

End Class
End Namespace
