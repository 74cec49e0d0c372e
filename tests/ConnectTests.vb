Imports System.Linq
Imports System.Text.RegularExpressions
Imports SolutionBackup

''' <summary>
''' The Backup command, run by the Visual Studio stand-in as Visual Studio runs it.
''' </summary>
Public Class ConnectTests

    ''' <summary>
    ''' Writes a classic-format solution: project A with its .user file, a form with its designer
    ''' file, a text file, a linked file and bulk files of random bytes; project B reached through
    ''' "..\".
    ''' </summary>
    Private Shared Function WriteSolution(ByVal bulkFiles As Integer) As String
        ' Each call builds its files under a fresh random temp folder, so tests never share or
        ' overwrite each other's files.
        Dim root As String = TempFolder()
        Directory.CreateDirectory(Path.Combine(root, "Sol", "A"))
        Directory.CreateDirectory(Path.Combine(root, "B"))
        ' Project A's path lies inside the solution folder; B's path "..\B\B.vbproj" climbs out of
        ' it. SolutionStand's regex reads the name and relative path from each Project line.
        File.WriteAllText(Path.Combine(root, "Sol", "Sol.sln"),
            "Microsoft Visual Studio Solution File, Format Version 9.00" & vbCrLf &
            "Project(""{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"") = ""A"", ""A\A.vbproj"", ""{6A1B0E54-52C4-4C4E-9B5B-1A4B32F3C001}""" & vbCrLf & "EndProject" & vbCrLf &
            "Project(""{F184B08F-C81C-45F6-A57F-5ABD9991F28F}"") = ""B"", ""..\B\B.vbproj"", ""{6A1B0E54-52C4-4C4E-9B5B-1A4B32F3C002}""" & vbCrLf & "EndProject" & vbCrLf)
        ' Each file holds its own relative name as text. Sol.suo and A.vbproj.user are not project
        ' items, yet the first test expects both in the archive.
        For Each name As String In {"Sol/Sol.suo", "Sol/A/A.vbproj.user", "Sol/A/Form1.vb", "Sol/A/Form1.Designer.vb", "Sol/A/Notes.txt", "Shared.vb", "B/Class1.vb"}
            File.WriteAllText(Path.Combine(root, name), name)
        Next
        ' A bound of 1048575 gives 1048576 bytes. Seed 1 makes the bulk files identical on every
        ' run, and random bytes barely compress, so each file adds about 1 MiB of real work.
        Dim bulk(1048575) As Byte
        Dim random As New Random(1)
        For i As Integer = 1 To bulkFiles
            random.NextBytes(bulk)
            File.WriteAllBytes(Path.Combine(root, "Sol", "A", "Bulk" & i & ".bin"), bulk)
        Next
        Dim project As XElement =
            <Project xmlns="http://schemas.microsoft.com/developer/msbuild/2003">
                <ItemGroup>
                    <Compile Include="Form1.vb"/>
                    <Compile Include="Form1.Designer.vb"><DependentUpon>Form1.vb</DependentUpon></Compile>
                    <Compile Include="..\..\Shared.vb"><Link>Shared.vb</Link></Compile>
                    <None Include="Notes.txt"/>
                    <%= Enumerable.Range(1, bulkFiles).Select(Function(i) <Content Include=<%= "Bulk" & i & ".bin" %>/>) %>
                </ItemGroup>
            </Project>
        project.Save(Path.Combine(root, "Sol", "A", "A.vbproj"))
        ' B is saved with A's item list although its folder holds none of those files; the test
        ' expects B to be left out whole, with a warning.
        project.Save(Path.Combine(root, "B", "B.vbproj"))
        Return Path.Combine(root, "Sol", "Sol.sln")
    End Function

    ''' <summary>
    ''' Runs the Backup command on the solution, saving the archive as zipName; the boxes that
    ''' show are answered OK and their captions returned. Cancel is clicked when asked.
    ''' </summary>
    Private Shared Function Backup(ByVal sln As String, ByVal zipName As String, ByVal cancel As Boolean, ByRef defaultName As String) As List(Of String)
        Dim captions As New List(Of String)
        Dim suggested As String = Nothing
        Dim exitCode As Integer = -1
        Answering(Sub(f)
                      If f.Text = "Backup solution" Then
                          ' The suggested name is read before zipName is typed over it, so the
                          ' caller can check the default.
                          suggested = Find(Of ComboBox)(f, Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text
                          SaveAs(f, zipName)
                      ElseIf f.Name = "frmProgress" Then
                          ' When cancel is False the progress window is left alone and closes by
                          ' itself once the archive is done.
                          If cancel Then Click(f, "cmdAnnulla")
                      Else
                          captions.Add(f.Text)
                          Click(f, "OK")
                      End If
                  End Sub,
                  Sub() exitCode = devenv.Program.Main({sln, "/Command", "SolutionBackup.Connect.Backup"}))
        Assert.Equal(0, exitCode)
        defaultName = suggested
        Return captions
    End Function

    <Fact>
    Public Sub Backup_WritesTheSolutionsFilesAndRemembersTheFolder()
        Dim sln As String = WriteSolution(0)
        Dim settings As New SolutionSettingsManager("SolutionBackup")
        settings.ArchivePath = TempFolder()
        Dim outFolder As String = TempFolder()
        Dim defaultName As String = Nothing

        Dim captions As List(Of String) = Backup(sln, Path.Combine(outFolder, "Sol.zip"), False, defaultName)

        Assert.Matches("^Sol_\d{8}_\d{4}\.zip$", defaultName)
        Dim names As String() = ZipBackupTests.ReadArchive(Path.Combine(outFolder, "Sol.zip")).Keys.Select(Function(n) n.Replace("\", "/")).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray
        ' The linked Shared.vb and everything of project B are absent, while Sol.suo and the .user
        ' file are present though no project lists them. Names are compared with "/" and in
        ' ordinal order.
        Assert.Equal({"A/A.vbproj", "A/A.vbproj.user", "A/Form1.Designer.vb", "A/Form1.vb", "A/Notes.txt", "Sol.sln", "Sol.suo"}, names)
        ' A new manager reads the stored value back, so this checks what was saved and not a
        ' cached field.
        Assert.Equal(outFolder, New SolutionSettingsManager("SolutionBackup").ArchivePath)
        ' Project B, outside the solution folder, is left out with a warning.
        Assert.Equal({"Some projects cannot be managed", Errors.GetNameAndVersion()}, captions)
    End Sub

    <Fact>
    Public Sub Backup_CancelledInTheProgressWindow_LeavesNoArchive()
        ' Ten bulk files of 1 MiB each keep the archive step busy long enough for the progress
        ' window to show.
        Dim sln As String = WriteSolution(10)
        Dim zipName As String = Path.Combine(TempFolder(), "Sol.zip")

        Dim captions As List(Of String) = Backup(sln, zipName, True, Nothing)

        Assert.False(File.Exists(zipName))
        ' The success box's caption is the name and version, so its absence shows the cancelled
        ' backup reported no success.
        Assert.DoesNotContain(Errors.GetNameAndVersion(), captions)
    End Sub

    <Fact>
    Public Sub Devenv_WithAnUnknownCommand_ExitsWithOne()
        ' No loaded add-in registered this name, so Main returns 1 before any command runs.
        Assert.Equal(1, devenv.Program.Main({WriteSolution(0), "/Command", "SolutionBackup.Connect.Nothing"}))
    End Sub

End Class
