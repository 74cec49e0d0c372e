Imports ICSharpCode.SharpZipLib.Zip
Imports SolutionBackup

Public Class ZipBackupTests

    ''' <summary>
    ''' Reads each entry into a map from entry name to its text, so a repeated name keeps only the
    ''' last content. The archive is closed only after every entry is read, because GetInputStream
    ''' reads from the open archive.
    ''' </summary>
    Friend Shared Function ReadArchive(ByVal zipName As String) As Dictionary(Of String, String)
        Dim entries As New Dictionary(Of String, String)
        Dim zip As New ZipFile(zipName)
        For Each entry As ZipEntry In zip
            entries(entry.Name) = New StreamReader(zip.GetInputStream(entry)).ReadToEnd()
        Next
        zip.Close()
        Return entries
    End Function

    <Fact>
    Public Sub CreateZipFile_StoresFilesUnderNamesRelativeToTheFolder()
        Dim dir As String = TempFolder()
        Directory.CreateDirectory(Path.Combine(dir, "Proj"))
        File.WriteAllText(Path.Combine(dir, "a.txt"), "first")
        File.WriteAllText(Path.Combine(dir, "Proj", "b.vb"), "second")
        Dim zipName As String = Path.Combine(TempFolder(), "out.zip")

        ' The third argument is the base folder. The test expects entry names relative to it and
        ' using the forward slash of zip names, so dir\Proj\b.vb must come back as Proj/b.vb.
        Dim ok As Boolean = New ZipBackup().CreateZipFile(zipName, {Path.Combine(dir, "a.txt"), Path.Combine(dir, "Proj", "b.vb")}, dir)

        Assert.True(ok)
        Dim entries As Dictionary(Of String, String) = ReadArchive(zipName)
        Assert.Equal(2, entries.Count)
        Assert.Equal("first", entries("a.txt"))
        Assert.Equal("second", entries("Proj/b.vb"))
    End Sub

    <Fact>
    Public Sub CreateZipFile_WithOneFile_StoresItUnderItsFullPath()
        Dim source As String = Path.Combine(TempFolder(), "single.txt")
        File.WriteAllText(source, "only")
        Dim zipName As String = Path.Combine(TempFolder(), "one.zip")

        ' With one path and no base folder, the expected entry name is the source path exactly as
        ' passed, which the Single predicate below checks.
        Assert.True(New ZipBackup().CreateZipFile(zipName, source))

        Dim entries As Dictionary(Of String, String) = ReadArchive(zipName)
        Assert.Equal("only", Assert.Single(entries, Function(e) e.Key = source).Value)
    End Sub

    <Fact>
    Public Sub CreateZipFile_WithTheProgressWindowAndOnlyEmptyFiles_StoresThem()
        Dim dir As String = TempFolder()
        File.WriteAllText(Path.Combine(dir, "empty.txt"), "")
        Dim zipName As String = Path.Combine(TempFolder(), "out.zip")
        ' With ProgressBarVisible set, frmProgress is used during the call. The handler closes any
        ' frmRuntimeError that appears, so a zero-length file must still yield an entry whose text
        ' is empty for the test to pass.
        Dim zip As New ZipBackup With {.ProgressBarVisible = True}
        Dim ok As Boolean = False

        Answering(Sub(f) If f.Name = "frmRuntimeError" Then Click(f, "cmdChiudi"),
                  Sub() ok = zip.CreateZipFile(zipName, {Path.Combine(dir, "empty.txt")}, dir))

        Assert.True(ok)
        Assert.Equal("", ReadArchive(zipName)("empty.txt"))
    End Sub

    <Fact>
    Public Sub CreateZipFile_WithAMissingFile_ReportsTheErrorAndRemovesTheArchive()
        Dim dir As String = TempFolder()
        File.WriteAllText(Path.Combine(dir, "a.txt"), "first")
        ' The archive goes in the source folder here, so the test can check that the failed call
        ' deletes it.
        Dim zipName As String = Path.Combine(dir, "out.zip")
        Dim report As String = Nothing
        Dim ok As Boolean = True

        ' The handler copies the message text out of the error window before closing it, so the
        ' report can then be searched for the exception type and the missing file name.
        Answering(Sub(f)
                      report = Find(Of TextBox)(f, Function(t) t.Name = "txtMessage").Text
                      Click(f, "cmdChiudi")
                  End Sub,
                  Sub() ok = New ZipBackup().CreateZipFile(zipName, {Path.Combine(dir, "a.txt"), Path.Combine(dir, "missing.txt")}, dir))

        Assert.False(ok)
        Assert.False(File.Exists(zipName))
        Assert.Contains("FileNotFoundException", report)
        Assert.Contains("missing.txt", report)
    End Sub

    <Fact>
    Public Sub CreateZipFile_FailingWhileTheProgressWindowShows_ClosesIt()
        Dim source As String = Path.Combine(TempFolder(), "locked.txt")
        File.WriteAllText(source, "data")
        Dim zip As New ZipBackup With {.ProgressBarVisible = True}
        Dim ok As Boolean = True

        ' FileShare.None keeps the file locked for the whole CreateZipFile call, so reading it
        ' fails while the progress window is in use. The lock is released only after the call
        ' returns.
        Using lock As New FileStream(source, FileMode.Open, FileAccess.Read, FileShare.None)
            Answering(Sub(f) If f.Name = "frmRuntimeError" Then Click(f, "cmdChiudi"),
                      Sub() ok = zip.CreateZipFile(Path.Combine(TempFolder(), "out.zip"), {source}, Path.GetDirectoryName(source)))
        End Using

        Assert.False(ok)
        ' OpenForms returns Nothing for a name that no open form has, so this passes only if the
        ' failure path closed frmProgress.
        Assert.Null(Application.OpenForms("frmProgress"))
    End Sub

End Class
