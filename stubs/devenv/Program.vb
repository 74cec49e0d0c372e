' A stand-in for Visual Studio (devenv.exe), not Visual Studio. It loads the add-ins registered by
' the .AddIn files beside it, opens a classic-format solution from disk and runs one named command,
' as Visual Studio's own "devenv Some.sln /Command Name" does. Only what the add-in calls is stood in
' for; see Stand.vb.

Public Module Program

    Public Function Main(ByVal args As String()) As Integer
        Dim commandName As String = args(Array.FindIndex(args, Function(a) a.Equals("/Command", StringComparison.OrdinalIgnoreCase)) + 1)
        Dim dte As New DteStand(Path.GetFullPath(args(0)))
        Dim application As DTE2 = Stand.Wrap(Of DTE2)(dte)
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory
        Dim connected As New List(Of IDTExtensibility2)

        For Each file As String In Directory.GetFiles(here, "*.AddIn")
            Dim addin As XElement = XDocument.Load(file).Root.Elements.First(Function(e) e.Name.LocalName = "Addin")
            Dim value As Func(Of String, String) = Function(name) addin.Elements.First(Function(e) e.Name.LocalName = name).Value
            Dim connect As Object = Reflection.Assembly.LoadFrom(Path.Combine(here, value("Assembly"))).CreateInstance(value("FullClassName"))
            Dim instance As AddIn = Stand.Wrap(Of AddIn)(New AddInStand(value("FullClassName"), connect))
            CType(connect, IDTExtensibility2).OnConnection(application, ext_ConnectMode.ext_cm_UISetup, instance, Nothing)
            connected.Add(CType(connect, IDTExtensibility2))
        Next

        Dim target As IDTCommandTarget = Nothing
        If Not dte.Registered.TryGetValue(commandName, target) Then
            Console.Error.WriteLine("Command """ & commandName & """ is not valid.")
            Return 1
        End If
        Dim status As vsCommandStatus, handled As Boolean
        target.QueryStatus(commandName, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, Nothing)
        If (status And vsCommandStatus.vsCommandStatusEnabled) <> 0 Then
            target.Exec(commandName, vsCommandExecOption.vsCommandExecOptionDoDefault, Nothing, Nothing, handled)
        End If
        For Each connect As IDTExtensibility2 In connected
            connect.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, Nothing)
        Next
        Return 0
    End Function

End Module
