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
        ' Loaded once the form has scaled itself. Until a place has been saved the designer's
        ' (0, 0) stays, and the dialog is centered.
        AddHandler F.Load, Sub()
                               settings.LoadFormLocationSize(F)
                               If F.Location <> Point.Empty Then F.StartPosition = FormStartPosition.Manual
                           End Sub
        F.ShowDialog()
        settings.SaveFormLocationSize(F)
        F.Dispose()
    End Sub

    Public Shared Function GetNameAndVersion() As String
        Dim name As Reflection.AssemblyName = GetType(Errors).Assembly.GetName
        Return name.Name & " " & name.Version.ToString
    End Function

End Class
