Imports Microsoft.Win32
Imports SolutionBackup

Public Class SolutionSettingsManagerTests

    <Fact>
    Public Sub ArchivePath_IsMyDocumentsUntilSavedThenTheSavedFolder()
        ' False lets the delete pass when the key is missing, so the default path is read.
        Registry.CurrentUser.DeleteSubKeyTree("GalroVia\SolutionBackup", False)
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), New SolutionSettingsManager("SolutionBackup").ArchivePath)

        Dim folder As String = TempFolder()
        Dim settings As New SolutionSettingsManager("SolutionBackup")
        settings.ArchivePath = folder

        ' A new instance reads the saved folder back from the registry.
        Assert.Equal(folder, New SolutionSettingsManager("SolutionBackup").ArchivePath)
    End Sub

End Class
