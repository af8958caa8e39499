Imports BatchPlotDWG

Public Class LibrariesTests

    <Fact>
    Public Sub Log_StartsANewFilePastTheSize_AndKeepsOnlyTheRetainCount()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "LibrariesTests_log_" & Guid.NewGuid.ToString("N"))
        Dim oListener As New LogDataNet.Logging.LogFileListener("LibTest", sDir, "yyyy-MM-dd", 1, 2)
        LogDataNet.Logger.Add(oListener)
        Dim sEntry As New String("x"c, 200000)
        For i As Integer = 1 To 20
            LogDataNet.Logger.Info(sEntry, "", 0)
        Next
        LogDataNet.Logger.Warn("last entry", "", 0)

        Dim sCurrent As String = oListener.GetLogPathAndFileName()
        Dim sFiles() As String = Directory.GetFiles(sDir, "LibTest_*.log")
        Assert.Equal(2, sFiles.Length)
        Assert.Contains(sCurrent, sFiles)
        Assert.True(New FileInfo(sFiles.First(Function(s) s <> sCurrent)).Length >= 1024 * 1024)
        Assert.EndsWith("_3.log", sCurrent)
        Assert.Contains("last entry", File.ReadAllText(sCurrent))
        Directory.Delete(sDir, True)
    End Sub

    <Fact>
    Public Sub SymmCrypto_DecryptsWhatItEncrypts_AndEncryptsAlikeEachTime()
        Dim oCrypto As New SymmCrypto(SymmCrypto.SymmProvEnum.DES)
        Dim sEncrypted As String = oCrypto.e("BatchPlotDWG1", "24dwZ")
        Assert.Equal(sEncrypted, New SymmCrypto(SymmCrypto.SymmProvEnum.DES).e("BatchPlotDWG1", "24dwZ"))
        Assert.Matches("^[0-9A-F]+$", sEncrypted)
        Assert.Equal("BatchPlotDWG1", oCrypto.d(sEncrypted, "24dwZ"))
    End Sub

    <Fact>
    Public Sub SymmCrypto_DecryptOfEmpty_IsEmpty()
        Assert.Equal("", New SymmCrypto(SymmCrypto.SymmProvEnum.DES).d("", "Zwg24"))
    End Sub

    <Fact>
    Public Sub Zip_OneArchivePerCall_HoldsThatCallsFilesAtItsRoot()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "LibrariesTests_zip_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim sA As String = Path.Combine(sDir, "A101.dwg")
        Dim sB As String = Path.Combine(sDir, "B202.dwg")
        File.WriteAllText(sA, "a")
        File.WriteAllText(sB, "b")
        Dim oZip As New clsIonicZip

        Assert.Equal("", oZip.DoZip(New String() {sA, sB}, Path.Combine(sDir, "all.zip")))
        Assert.Equal("", oZip.DoZip(New String() {sB}, Path.Combine(sDir, "B202.zip")))

        Assert.Equal({"A101.dwg", "B202.dwg"}, EntryNames(Path.Combine(sDir, "all.zip")))
        Assert.Equal({"B202.dwg"}, EntryNames(Path.Combine(sDir, "B202.zip")))
        Directory.Delete(sDir, True)
    End Sub

    <Fact>
    Public Sub Zip_AfterAFailedCall_HoldsOnlyTheNextCallsFiles()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "LibrariesTests_zip_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim sA As String = Path.Combine(sDir, "A101.dwg")
        File.WriteAllText(sA, "a")
        Dim oZip As New clsIonicZip

        Assert.Equal("File Not Found", oZip.DoZip(New String() {sA, Path.Combine(sDir, "missing.dwg")}, Path.Combine(sDir, "set.zip")))
        Assert.Equal("", oZip.DoZip(New String() {sA}, Path.Combine(sDir, "set.zip")))

        Assert.Equal({"A101.dwg"}, EntryNames(Path.Combine(sDir, "set.zip")))
        Directory.Delete(sDir, True)
    End Sub

    Private Shared Function EntryNames(ByVal sZipFile As String) As String()
        If Not File.Exists(sZipFile) Then Return {}
        Using oArchive = Ionic.Zip.ZipFile.Read(sZipFile)
            Return oArchive.EntryFileNames.OrderBy(Function(s) s).ToArray
        End Using
    End Function

End Class
