' Part of the Visual Studio stand-in: the objects that it hands the add-in. EnvDTE's interfaces are
' large, so one proxy forwards each member that is called, by name, to a small class below that
' holds it; a member that no class holds fails as missing.

Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Text.RegularExpressions
Imports <xmlns:b="http://schemas.microsoft.com/developer/msbuild/2003">

Public Class Stand
    Inherits RealProxy

    Private ReadOnly target As Object

    Private Sub New(ByVal type As Type, ByVal target As Object)
        MyBase.New(type)
        Me.target = target
    End Sub

    Public Shared Function Wrap(Of T)(ByVal target As Object) As T
        Return CType(New Stand(GetType(T), target).GetTransparentProxy(), T)
    End Function

    Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
        Dim called As IMethodCallMessage = CType(msg, IMethodCallMessage)
        Dim name As String = called.MethodName
        If name.StartsWith("get_") Then name = name.Substring(4)
        Dim args As Object() = called.Args
        Try
            Dim result As Object = target.GetType().InvokeMember(name, BindingFlags.InvokeMethod Or BindingFlags.GetProperty Or BindingFlags.Public Or BindingFlags.Instance, Nothing, target, args)
            Return New ReturnMessage(result, args, args.Length, called.LogicalCallContext, called)
        Catch ex As TargetInvocationException
            Return New ReturnMessage(ex.InnerException, called)
        Catch ex As Exception
            Return New ReturnMessage(ex, called)
        End Try
    End Function

End Class

Public Class DteStand
    Public ReadOnly Registered As New Dictionary(Of String, IDTCommandTarget)
    Public ReadOnly Property Solution As Solution

    Public Sub New(ByVal fullName As String)
        Solution = Stand.Wrap(Of Solution)(New SolutionStand(fullName))
    End Sub

    Public ReadOnly Property Commands As Commands
        Get
            Return Stand.Wrap(Of Commands2)(New CommandsStand(Registered))
        End Get
    End Property
End Class

''' <summary>
''' Registers each command under its full name, the add-in's ProgID and the command's name.
''' </summary>
Public Class CommandsStand
    Private ReadOnly registered As Dictionary(Of String, IDTCommandTarget)

    Public Sub New(ByVal registered As Dictionary(Of String, IDTCommandTarget))
        Me.registered = registered
    End Sub

    ''' <summary>
    ''' Here the command is only added to the table and Nothing is returned, while Visual Studio
    ''' returns the new Command; the button text, tooltip, bitmap and remaining arguments are
    ''' ignored.
    ''' </summary>
    Public Function AddNamedCommand2(ByVal addIn As AddIn, ByVal name As String, ByVal buttonText As Object, ByVal tooltip As Object, ByVal msoButton As Object, ByVal bitmap As Object, ByVal contextUIGUIDs As Object, ByVal status As Object, ByVal style As Object, ByVal controlType As Object) As Command
        registered(addIn.ProgID & "." & name) = CType(addIn.Object, IDTCommandTarget)
        Return Nothing
    End Function
End Class

Public Class AddInStand
    Public ReadOnly Property ProgID As String
    Public ReadOnly Property [Object] As Object

    Public Sub New(ByVal progID As String, ByVal connect As Object)
        Me.ProgID = progID
        Me.Object = connect
    End Sub
End Class

''' <summary>
''' A solution read from its .sln file: one project for each Project line.
''' </summary>
Public Class SolutionStand
    Public ReadOnly Property FullName As String
    Public ReadOnly Property Projects As Projects

    Public Sub New(ByVal fullName As String)
        Me.FullName = fullName
        Dim list As New List(Of Object)
        For Each line As String In File.ReadAllLines(fullName)
            Dim m As Match = Regex.Match(line, "^Project\(""[^""]*""\)\s*=\s*""([^""]*)""\s*,\s*""([^""]*)""")
            If m.Success Then list.Add(Stand.Wrap(Of Project)(New ProjectStand(m.Groups(1).Value, m.Groups(2).Value, Path.GetDirectoryName(fullName))))
        Next
        Projects = Stand.Wrap(Of Projects)(New ListStand(list))
    End Sub
End Class

''' <summary>
''' A project read from its file: its Compile, EmbeddedResource, None and Content items, each item
''' with DependentUpon nested under its parent.
''' </summary>
Public Class ProjectStand
    Public ReadOnly Property Name As String
    Public ReadOnly Property UniqueName As String
    Public ReadOnly Property ProjectItems As ProjectItems

    Public Sub New(ByVal name As String, ByVal uniqueName As String, ByVal solutionFolder As String)
        Me.Name = name
        Me.UniqueName = uniqueName
        Dim top As New List(Of Object)
        Dim projectFile As String = Path.GetFullPath(Path.Combine(solutionFolder, uniqueName.Replace("\"c, "/"c)))
        If File.Exists(projectFile) Then
            Dim kinds As String() = {"Compile", "EmbeddedResource", "None", "Content"}
            Dim entries As XElement() = XDocument.Load(projectFile).<b:Project>.<b:ItemGroup>.Elements.Where(Function(e) kinds.Contains(e.Name.LocalName)).ToArray
            Dim items As New Dictionary(Of String, ItemStand)(StringComparer.OrdinalIgnoreCase)
            For Each e As XElement In entries
                ' Every item here is a file at the top of the project or under its parent; Visual
                ' Studio also lists folder items and puts files in subfolders under them.
                items(e.@Include) = New ItemStand(Path.GetFullPath(Path.Combine(Path.GetDirectoryName(projectFile), e.@Include.Replace("\"c, "/"c))), e.<b:Link>.Any)
            Next
            For Each e As XElement In entries
                Dim item As Object = Stand.Wrap(Of ProjectItem)(items(e.@Include))
                If e.<b:DependentUpon>.Any Then
                    ' DependentUpon names a file in the item's own folder.
                    items(e.@Include.Substring(0, e.@Include.LastIndexOf("\"c) + 1) & e.<b:DependentUpon>.Value).Children.Add(item)
                Else
                    top.Add(item)
                End If
            Next
        End If
        ProjectItems = Stand.Wrap(Of ProjectItems)(New ListStand(top))
    End Sub
End Class

Public Class ItemStand
    Public ReadOnly Children As New List(Of Object)
    Private ReadOnly fullPath As String
    Private ReadOnly isLink As Boolean

    Public Sub New(ByVal fullPath As String, ByVal isLink As Boolean)
        Me.fullPath = fullPath
        Me.isLink = isLink
    End Sub

    ''' <summary>
    ''' Kind is always a physical file and FileCount always 1, and FileNames ignores the index; in
    ''' Visual Studio folders report another kind.
    ''' </summary>
    Public ReadOnly Property Kind As String = EnvDTE.Constants.vsProjectItemKindPhysicalFile
    Public ReadOnly Property FileCount As Short = 1
    Public ReadOnly Property FileNames(ByVal index As Short) As String
        Get
            Return fullPath
        End Get
    End Property
    Public ReadOnly Property Properties As Properties
        Get
            Return Stand.Wrap(Of Properties)(New PropertiesStand(isLink))
        End Get
    End Property
    Public ReadOnly Property ProjectItems As ProjectItems
        Get
            Return Stand.Wrap(Of ProjectItems)(New ListStand(Children))
        End Get
    End Property
End Class

Public Class PropertiesStand
    Private ReadOnly isLink As Boolean

    Public Sub New(ByVal isLink As Boolean)
        Me.isLink = isLink
    End Sub

    Public Function Item(ByVal index As Object) As EnvDTE.Property
        ' Only the IsLink property exists in this stub; any other name throws, while Visual Studio
        ' items carry many properties.
        If Not "IsLink".Equals(index) Then Throw New ArgumentException("No property " & index.ToString)
        Return Stand.Wrap(Of EnvDTE.Property)(New PropertyStand(isLink))
    End Function
End Class

Public Class PropertyStand
    Public ReadOnly Property Value As Object

    Public Sub New(ByVal value As Object)
        Me.Value = value
    End Sub
End Class

''' <summary>
''' Projects and ProjectItems: a list that For Each walks.
''' </summary>
Public Class ListStand
    Private ReadOnly items As List(Of Object)

    Public Sub New(ByVal items As List(Of Object))
        Me.items = items
    End Sub

    Public Function GetEnumerator() As IEnumerator
        Return items.GetEnumerator()
    End Function
End Class
