Imports Extensibility
Imports EnvDTE
Imports EnvDTE80

''' <summary>
''' The add-in's start: Visual Studio creates it, hands it the application and runs its Backup
''' command through it.
''' </summary>
<CLSCompliant(False)> Public Class Connect
    Implements IDTExtensibility2
    Implements IDTCommandTarget

    ''' <summary>
    ''' The full name under which Visual Studio knows the command: the add-in's ProgID, then
    ''' ".Backup", the name given to AddNamedCommand2 below. QueryStatus and Exec act only on this
    ''' name, so the two must change together.
    ''' </summary>
    Private Const BackupCommand As String = "SolutionBackup.Connect.Backup"

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As ext_ConnectMode, ByVal addInInst As Object, ByRef custom As Array) Implements IDTExtensibility2.OnConnection
        ' Stored on every connect mode, not only on UI setup, because VS.Solution reads this
        ' shared field when the command later runs.
        VS.Application = CType(application, DTE2)
        ' Visual Studio sets up the add-in's commands once, on UI setup, and keeps them.
        If connectMode = ext_ConnectMode.ext_cm_UISetup Then
            Dim commands As Commands2 = CType(VS.Application.Commands, Commands2)
            ' The command is registered as "Backup"; Visual Studio prefixes the add-in's ProgID,
            ' which gives BackupCommand. The optional arguments after the context GUIDs keep their
            ' defaults.
            commands.AddNamedCommand2(CType(addInInst, AddIn), "Backup", "Backup solution", "Writes every file of the solution into a ZIP archive", True, 59, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The remaining IDTExtensibility2 events need no work here; the interface requires each
    ''' method.
    ''' </summary>
    Public Sub OnDisconnection(ByVal disconnectMode As ext_DisconnectMode, ByRef custom As Array) Implements IDTExtensibility2.OnDisconnection
    End Sub
    Public Sub OnAddInsUpdate(ByRef custom As Array) Implements IDTExtensibility2.OnAddInsUpdate
    End Sub
    Public Sub OnStartupComplete(ByRef custom As Array) Implements IDTExtensibility2.OnStartupComplete
    End Sub
    Public Sub OnBeginShutdown(ByRef custom As Array) Implements IDTExtensibility2.OnBeginShutdown
    End Sub

    ''' <summary>
    ''' Any other command name leaves status as it was, so only Backup is reported as supported and
    ''' enabled.
    ''' </summary>
    Public Sub QueryStatus(ByVal commandName As String, ByVal neededText As vsCommandStatusTextWanted, ByRef status As vsCommandStatus, ByRef commandText As Object) Implements IDTCommandTarget.QueryStatus
        If commandName = BackupCommand Then
            status = vsCommandStatus.vsCommandStatusSupported Or vsCommandStatus.vsCommandStatusEnabled
        End If
    End Sub

    ''' <summary>
    ''' For other names handled stays False, which tells Visual Studio this add-in did not run them.
    ''' </summary>
    Public Sub Exec(ByVal commandName As String, ByVal executeOption As vsCommandExecOption, ByRef varIn As Object, ByRef varOut As Object, ByRef handled As Boolean) Implements IDTCommandTarget.Exec
        If commandName = BackupCommand Then
            Backup()
            handled = True
        End If
    End Sub

    ''' <summary>
    ''' Asks where to write the archive, starting in the last folder used, and writes the
    ''' solution's files into it. ZipBackup reports its own errors and the cancel.
    ''' </summary>
    Private Sub Backup()
        ' Any exception from the settings, the dialog or the archive step goes to the error dialog
        ' instead of reaching Visual Studio.
        Try
            Dim settings As New SolutionSettingsManager("SolutionBackup")
            Dim dlg As New SaveFileDialog
            dlg.Title = "Backup solution"
            dlg.Filter = "ZIP archives (*.zip)|*.zip"
            dlg.InitialDirectory = settings.ArchivePath
            ' The suggested name is the solution's name, an underscore, eight date digits, an
            ' underscore, four time digits and ".zip"; for a solution named Sol that matches
            ' ^Sol_\d{8}_\d{4}\.zip$, as ConnectTests checks.
            dlg.FileName = SolutionItemsManager.GetActiveSolutionName & "_" & Now.ToString("yyyyMMdd_HHmm") & ".zip"
            If dlg.ShowDialog = DialogResult.OK Then
                ' The folder is saved as soon as OK is pressed, before the archive is written, so
                ' it is remembered even if writing later fails or is cancelled.
                settings.ArchivePath = IO.Path.GetDirectoryName(dlg.FileName)
                Dim zip As New ZipBackup
                zip.ProgressBarVisible = True
                ' False means ZipBackup has already reported the error or the cancel, so the
                ' success box is skipped.
                If zip.CreateZipFile(dlg.FileName, SolutionItemsManager.GetSolutionFiles(), SolutionItemsManager.GetActiveSolutionPath) Then
                    ' This box's caption is the assembly's name and version; the tests tell
                    ' success apart by that caption.
                    MsgBox("The solution has been saved in" & vbCrLf & dlg.FileName, MsgBoxStyle.Information, Errors.GetNameAndVersion())
                End If
            End If
        Catch ex As Exception
            Errors.ErrorMessage(ex)
        End Try
    End Sub

End Class
