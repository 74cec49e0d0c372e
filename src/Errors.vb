''' <summary>
''' Reports the add-in's failures through frmRuntimeError.
''' </summary>
Public Class Errors

    ''' <summary>
    ''' Shows the exception's full text modally, in the size and place the user last gave the
    ''' dialog.
    ''' </summary>
    Public Shared Sub ErrorMessage(ByVal ex As Exception)
        Dim settings As New SolutionSettingsManager("SolutionBackup")
        Dim F As New frmRuntimeError
        F.ErrorMessage = ex.ToString
        ' Loaded on Load, after the form has centered itself, so the first showing stays centered.
        AddHandler F.Load, Sub() settings.LoadFormLocationSize(F)
        F.ShowDialog()
        settings.SaveFormLocationSize(F)
        F.Dispose()
    End Sub

    Public Shared Function GetNameAndVersion() As String
        Dim name As Reflection.AssemblyName = GetType(Errors).Assembly.GetName
        Return name.Name & " " & name.Version.ToString
    End Function

End Class
