' Collects the full paths of the files that make up the open Visual Studio solution.
' GetSolutionFiles starts with the solution file and its .suo file if present. It then walks each
' project, taking the project file, its .user file and, recursively, every existing physical,
' non-linked item file. Projects whose path climbs above the solution folder or lies on another
' drive are skipped with a warning box. Errors go to Errors.ErrorMessage and are swallowed, so
' callers may get a partial or empty list.
Imports SO = System.IO
Imports EnvDTE
Imports EnvDTE80
Imports System.Collections.Specialized

<CLSCompliant(False)> Public Class SolutionItemsManager
    Public Shared Function GetActiveSolution() As Solution
        Return VS.Solution
    End Function
    Public Shared Function GetActiveSolutionName() As String
        Return SO.Path.GetFileNameWithoutExtension(VS.Solution.FullName)
    End Function
    Public Shared Function GetActiveSolutionPath() As String
        Return SO.Path.GetDirectoryName(VS.Solution.FullName)
    End Function
    Public Shared Function GetActiveSolutionFileInfo() As SO.FileInfo
        Return New SO.FileInfo(VS.Solution.FullName)
    End Function

    Public Shared Function GetSolutionFiles() As String()
        Try
            Dim coll As ArrayList = New ArrayList
            coll.Add(VS.Solution.FullName)
            Dim suoName As String = SolutionItemsManager.GetActiveSolutionPath & "\" & SO.Path.GetFileNameWithoutExtension(SolutionItemsManager.GetActiveSolution.FullName) & ".suo"
            If SO.File.Exists(suoName) Then coll.Add(suoName)
            Dim item As EnvDTE.Project
            For Each item In SolutionItemsManager.GetActiveSolution.Projects
                _getProjectFiles(item, coll)
            Next
            ' ToArray with the String type yields a typed array that DirectCast accepts; any
            ' exception returns an empty array instead.
            Return DirectCast(coll.ToArray(GetType(String)), String())
        Catch ex As Exception
            Errors.ErrorMessage(ex)
            Return New String() {}
        End Try
    End Function
    Private Shared Sub _getProjectFiles(ByVal project As EnvDTE.Project, ByVal coll As ArrayList)
        Try
            Dim discardedProjects As StringCollection = New StringCollection
            ' UniqueName is joined to the solution folder, e.g. C:\Sol plus Proj\Proj.vbproj gives
            ' C:\Sol\Proj\Proj.vbproj.
            Dim projFullPath As String = SolutionItemsManager.GetActiveSolutionPath & "\" & project.UniqueName
            If SolutionItemsManager.IsSpecialProject(project.UniqueName) Then Exit Sub
            ' A project counts as outside when the joined path contains ..\ or UniqueName is
            ' rooted on a drive other than the solution's; such projects and their items are left
            ' out of the list.
            If (projFullPath.IndexOf("..\") > -1) OrElse (SO.Path.IsPathRooted(project.UniqueName) AndAlso (SO.Path.GetPathRoot(project.UniqueName) <> SO.Path.GetPathRoot(GetActiveSolutionPath))) Then
                ' Setting the current directory makes GetFullPath resolve a relative UniqueName
                ' against the solution folder for the warning text; this changes process-wide
                ' state.
                Environment.CurrentDirectory = SolutionItemsManager.GetActiveSolutionPath
                discardedProjects.Add(project.Name & " --> (" & SO.Path.GetFullPath(project.UniqueName) & ")")
            Else
                If SO.File.Exists(projFullPath) Then
                    coll.Add(projFullPath)
                    If SO.File.Exists(projFullPath & ".user") Then
                        coll.Add(projFullPath & ".user")
                    End If
                End If
                SolutionItemsManager._getProjectItems(project.ProjectItems, coll)
            End If
            ' discardedProjects is created anew for each project, so it holds at most one entry
            ' and each outside project gets its own box.
            If discardedProjects.Count Then
                Dim msg As String = "WARNING:" & vbCrLf & "one or more projects are saved in a folder outside current solution folder or in a different drive." & vbCrLf & "SolutionBackup can't manage them (otherwise ZIP archive would be out of standard)." & vbCrLf & vbCrLf & "Solution folder:" & vbCrLf & SolutionItemsManager.GetActiveSolutionPath & vbCrLf & vbCrLf & "Discarded projects:" & vbCrLf
                For Each item As String In discardedProjects
                    msg = msg & item & vbCrLf
                Next item
                MsgBox(msg, MsgBoxStyle.Exclamation, "Some projects cannot be managed")
            End If
        Catch ex As Exception
            Errors.ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the name &lt;MiscFiles&gt; is special; for any other name the function falls through
    ''' and returns the default False.
    ''' </summary>
    Private Shared Function IsSpecialProject(ByVal name As String) As Boolean
        If name = "<MiscFiles>" Then Return True
    End Function
    Private Shared Sub _getProjectItems(ByRef Items As EnvDTE.ProjectItems, ByRef coll As ArrayList)
        Try
            If Items Is Nothing Then Exit Sub
            Dim item As EnvDTE.ProjectItem
            For Each item In Items
                ' Only physical files whose IsLink property is False are added; items of other
                ' kinds are not added, but their children are still visited below.
                If (item.Kind = EnvDTE.Constants.vsProjectItemKindPhysicalFile) AndAlso (item.Properties.Item("IsLink").Value = False) Then
                    Dim i As Integer
                    ' FileNames is 1-based, so indexes run from 1 to FileCount; names missing on
                    ' disk are skipped.
                    For i = 1 To item.FileCount
                        If SO.File.Exists(item.FileNames(i)) Then
                            coll.Add(item.FileNames(i))
                        End If
                    Next
                End If
                ' Recursion descends into nested items such as folder contents; a Nothing
                ' collection ends the branch at the top check.
                SolutionItemsManager._getProjectItems(item.ProjectItems, coll)
            Next item
        Catch ex As Exception
            Errors.ErrorMessage(ex)
        End Try
    End Sub

End Class
