Imports System.ComponentModel
Imports System.IO
Imports Xunit
Imports HardwareIdentifier = App.Caching.HardwareIdentifier

''' <summary>
''' The licence engine refuses here, as it stays in force, and its own rules hold.
''' </summary>
Public Class LicenceEngineTests

    Private Shared ReadOnly GuardedTypes As Type() = {GetType(Global.OfficeRibbonUi.PresentationRibbonCollection), GetType(Global.App.Launcher.ConverterLauncher)}

    <Fact>
    Public Sub Validate_RefusesBothGuardedTypes()
        For Each guarded As Type In GuardedTypes
            Assert.Throws(Of LicenseException)(Sub() LicenseManager.Validate(guarded))
        Next
    End Sub

    <Fact>
    Public Sub Validate_RefusesBothGuardedTypes_WithLicenceShapedFilesBesideTheAssembly()
        ' A licence-shaped document, plain and run through the engine's own cipher, under names a
        ' licence file might have, in each folder the provider searches that a test can write to.
        Dim document As New HardwareIdentifier.CacheStatistics()
        Dim entry As New HardwareIdentifier.HardwareEntry("License")
        entry.SetValue("Activation", New String("0"c, 96), "")
        entry.SetValue("IsBlocked", "False", "")
        entry.SetValue("Notes", "0000-0000-0000-0000-0000", "")
        document.GetEntries().Add(entry)
        Dim plain As New MemoryStream()
        document.Write(New StreamWriter(plain))
        Dim cipher As Byte() = New HardwareIdentifier().EncryptBytes(plain.ToArray(), True)

        Dim folders As New List(Of String) From {AppDomain.CurrentDomain.BaseDirectory, Path.GetDirectoryName(GetType(Global.Licensing.FileLicenseProvider).Assembly.Location)}
        Dim written As New List(Of String)
        Try
            For Each folder As String In folders.Distinct()
                For Each name As String In {"PPTJingLing.lic", "license.lic", "PPTJingLing.license"}
                    written.Add(Path.Combine(folder, name))
                    File.WriteAllBytes(written.Last(), plain.ToArray())
                Next
                written.Add(Path.Combine(folder, "PPTJingLing.key"))
                File.WriteAllBytes(written.Last(), cipher)
            Next
            For Each guarded As Type In GuardedTypes
                Assert.Throws(Of LicenseException)(Sub() LicenseManager.Validate(guarded))
            Next
        Finally
            For Each written1 As String In written
                File.Delete(written1)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub BootstrapPrepare_PassesOnTheConverterLaunchersRefusal()
        Dim ex As TypeInitializationException = Assert.Throws(Of TypeInitializationException)(Sub() Global.App.Core.Bootstrap.Prepare())
        Assert.IsType(Of LicenseException)(ex.InnerException)
        ' Refused, Prepare is not marked done: it refuses again.
        Assert.Throws(Of TypeInitializationException)(Sub() Global.App.Core.Bootstrap.Prepare())
    End Sub

    <Fact>
    Public Sub StringTable_HasNoResourceHere_AndFailsEveryLookup()
        Assert.Null(Global.StringTable.StringTable.GetSource())
        Assert.Throws(Of System.Resources.MissingManifestResourceException)(Function() Global.StringTable.StringTable.GetString(476))
    End Sub

    <Fact>
    Public Sub CacheStatistics_WritesAndReadsEntriesFieldsAndComments()
        Dim document As New HardwareIdentifier.CacheStatistics()
        Dim board As New HardwareIdentifier.HardwareEntry("Win32_BaseBoard")
        board.SetValue("SerialNumber", " a=b; c ", "first")
        board.SetValue("Product", "主板", "")
        board.SetValue("SerialNumber", "X1", "replaced")
        document.GetEntries().Add(board)
        Dim bios As New HardwareIdentifier.HardwareEntry("Win32_Bios")
        bios.SetValue("SerialNumber", "", "")
        document.GetEntries().Add(bios)

        Dim file1 As String = Path.GetTempFileName()
        Try
            document.Save(file1)
            For Each read As HardwareIdentifier.CacheStatistics In {New HardwareIdentifier.CacheStatistics(file1), New HardwareIdentifier.CacheStatistics(New MemoryStream(File.ReadAllBytes(file1)))}
                Assert.Equal(2, read.GetEntries().Count)
                Dim readBoard As HardwareIdentifier.HardwareEntry = read.GetEntries().GetItem(0)
                Assert.Equal("Win32_BaseBoard", readBoard.Name)
                Assert.Equal(2, readBoard.GetValueCount())
                Assert.Equal("X1", readBoard.GetValue("SerialNumber"))
                Assert.Equal("replaced", readBoard.GetValue(0).Comment)
                Assert.Equal("主板", readBoard.GetValue(1).GetText())
                Assert.Null(readBoard.GetValue("Missing"))
                Assert.Equal("", read.Sections.GetSection("Win32_Bios").GetValue("SerialNumber"))
                Assert.Null(read.Sections.GetSection("Win32_DiskDrive"))
            Next
        Finally
            File.Delete(file1)
        End Try

        Dim odd As New HardwareIdentifier.CacheStatistics(New MemoryStream(System.Text.Encoding.UTF8.GetBytes("a=1" & vbLf & "[E]" & vbLf & "k= v=2 " & vbLf & "no equals sign")))
        Assert.Equal(1, odd.GetEntries().Count)
        Assert.Equal(" v=2 ", odd.Sections.GetSection("E").GetValue("k"))
        Assert.Equal(1, odd.GetEntries().GetItem(0).GetValueCount())
    End Sub

    <Fact>
    Public Sub Verify_AcceptsOnlyTheKeysOwnSignatureOfTheSameData()
        Dim signer As New System.Security.Cryptography.RSACryptoServiceProvider()
        Dim key As New HardwareIdentifier.RsaCipher()
        key.FromXmlString(signer.ToXmlString(False))
        Dim data As Byte() = {1, 2, 3, 4}
        Dim signature As Byte() = signer.SignData(data, "SHA256")
        Dim keys As New List(Of HardwareIdentifier.RsaCipher) From {key}

        Assert.True(HardwareIdentifier.ActivationState.Verify(keys, data, signature))
        Assert.False(HardwareIdentifier.ActivationState.Verify(keys, {1, 2, 3, 5}, signature))
        Assert.False(HardwareIdentifier.ActivationState.Verify(New List(Of HardwareIdentifier.RsaCipher) From {New HardwareIdentifier.RsaCipher()}, data, signature))
        Assert.False(HardwareIdentifier.ActivationState.Verify(New List(Of HardwareIdentifier.RsaCipher), data, signature))
        Assert.False(HardwareIdentifier.ActivationState.Verify(keys, data, New Byte() {}))
    End Sub

    <Fact>
    Public Sub KeyRulesAndKeys_MakeNothingThatPasses()
        ' The product's key rules are not shipped: a check that asks for one refuses any key.
        Assert.False(HardwareIdentifier.FieldLabels.ValidateKeyFormat("ABCD-EFGH-IJKL-MNOP", True, False, False, False))
        Assert.False(HardwareIdentifier.FieldLabels.ValidateKeyFormat("ABCD-EFGH-IJKL-MNOP", False, True, False, False))
        ' A key built from no hardware text is empty, which no licence serial equals.
        Assert.Equal("", HardwareIdentifier.BuildBasicKey(False, False, False, False))
        Assert.Equal("", HardwareIdentifier.BuildCompactKey(False, False, False, False))
        ' Clearing a discarded licence's key pages zeroes the buffers.
        Dim pages As New HardwareIdentifier.KeyPages()
        Dim buffer As Byte() = {7, 8, 9}
        pages.Add(buffer)
        pages.Clear()
        Assert.Equal(New Byte() {0, 0, 0}, buffer)
    End Sub
End Class
