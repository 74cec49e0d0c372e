' Stores add-in settings in two places: per-user values under a fixed key in HKEY_CURRENT_USER,
' and per-solution values as persisted solution globals whose names start with Prefix. ArchivePath
' and form bounds go to the registry, with the user's Documents folder as the archive path
' default. The solution-global helpers are private.
Imports Microsoft.Win32

Public Class SolutionSettingsManager
    Private _prefix As String = "CustomSettings"

    Public Sub New(ByVal SettingsPrefix As String)
        MyBase.New()
        _prefix = SettingsPrefix
    End Sub

    Property Prefix() As String
        Get
            Return _prefix
        End Get
        Set(ByVal Value As String)
            _prefix = Value
        End Set
    End Property

    Property ArchivePath() As String
        Get
            Return LoadRegistrySetting("ArchivePath", Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
        End Get
        Set(ByVal Value As String)
            SaveRegistrySetting("ArchivePath", Value)
        End Set
    End Property

#Region " Registry's managers "
    ''' <summary>
    ''' Created if absent and opened once per instance when fields initialize; subkeys below it are
    ''' created on demand.
    ''' </summary>
    Private R As RegistryKey = Registry.CurrentUser.CreateSubKey("GalroVia\SolutionBackup")
    Public Sub LoadFormLocationSize(ByVal F As Form)
        Dim key As String = "DialogSettings\" & F.Name
        ' The form's current value is the default when nothing is saved yet; the form's Name picks
        ' the subkey, so forms sharing a Name share bounds.
        F.Width = LoadRegistrySetting("Width", F.Width, key)
        F.Height = LoadRegistrySetting("Height", F.Height, key)
        F.Top = LoadRegistrySetting("Top", F.Top, key)
        F.Left = LoadRegistrySetting("Left", F.Left, key)
    End Sub
    Public Sub SaveFormLocationSize(ByVal F As Form)
        Dim key As String = "DialogSettings\" & F.Name
        SaveRegistrySetting("Width", F.Width, key)
        SaveRegistrySetting("Height", F.Height, key)
        SaveRegistrySetting("Top", F.Top, key)
        SaveRegistrySetting("Left", F.Left, key)
    End Sub
#End Region

#Region " Solution Settings "
    Private Function LoadSolutionSetting(ByVal name As String, ByVal defaultValue As Object) As Object
        ' The prefix keeps names apart, e.g. prefix CustomSettings and name Last give
        ' CustomSettings.Last.
        name = Prefix & "." & name
        If VS.Solution.Globals.VariableExists(name) Then
            Return VS.Solution.Globals.VariableValue(name)
        Else
            Return defaultValue
        End If
    End Function
    Private Sub SaveSolutionSetting(ByVal name As String, ByVal value As Object)
        name = Prefix & "." & name
        Dim globals As EnvDTE.Globals = VS.Solution.Globals
        globals.VariableValue(name) = value
        ' Marking the variable persistent makes it get saved with the solution rather than last
        ' only for the session.
        globals.VariablePersists(name) = True
    End Sub
#End Region

#Region " Private functions "
    ''' <summary>
    ''' An empty subKey reads from the root key; otherwise the subkey is created if needed and
    ''' disposed after reading. The default comes back when the value is absent.
    ''' </summary>
    Private Function LoadRegistrySetting(ByVal name As String, ByVal defaultValue As Object, Optional ByVal subKey As String = "") As Object
        If subKey.Length <> 0 Then
            Using key As RegistryKey = R.CreateSubKey(subKey)
                Return key.GetValue(name, defaultValue)
            End Using
        Else
            Return R.GetValue(name, defaultValue)
        End If
    End Function
    Private Sub SaveRegistrySetting(ByVal name As String, ByVal value As Object, Optional ByVal subKey As String = "")
        If subKey.Length <> 0 Then
            Using key As RegistryKey = R.CreateSubKey(subKey)
                key.SetValue(name, value)
            End Using
        Else
            R.SetValue(name, value)
        End If
    End Sub
#End Region
End Class
