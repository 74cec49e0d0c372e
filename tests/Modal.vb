Imports System.Linq

''' <summary>
''' Answers the windows that the code under test opens, from a WinForms timer that runs inside
''' their modal loops.
''' </summary>
Friend Module Modal

    ''' <summary>
    ''' Runs action; each window that shows meanwhile is handed once to answer, posted to the
    ''' window so that a box the answer opens gets its own turn.
    ''' </summary>
    Public Sub Answering(ByVal answer As Action(Of Form), ByVal action As Action)
        Dim seen As New List(Of Form)
        Dim failure As Exception = Nothing
        Dim t As New Timer With {.Interval = 20}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                   If f.Visible AndAlso Not seen.Contains(f) Then
                                       seen.Add(f)
                                       f.BeginInvoke(Sub()
                                                         Try
                                                             answer(f)
                                                         Catch ex As Exception
                                                             ' Closing the window ends its modal loop: the test fails, not hangs.
                                                             failure = ex
                                                             f.Close()
                                                         End Try
                                                     End Sub)
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New InvalidOperationException("A window was not answered.", failure)
    End Sub

    ''' <summary>
    ''' Clicks the button with this name or, in Mono's own dialogs, this text.
    ''' </summary>
    Public Sub Click(ByVal f As Form, ByVal button As String)
        Find(Of Button)(f, Function(b) b.Name = button OrElse b.Text = button).PerformClick()
    End Sub

    ''' <summary>
    ''' Types a full path as the file name of Mono's file dialog and saves.
    ''' </summary>
    Public Sub SaveAs(ByVal f As Form, ByVal fileName As String)
        Find(Of ComboBox)(f, Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
        Click(f, "Save")
    End Sub

    Public Function Find(Of T As Control)(ByVal parent As Control, ByVal match As Func(Of T, Boolean)) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso match(DirectCast(c, T)) Then Return DirectCast(c, T)
            Dim inner As T = Find(c, match)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Public Function TempFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Return dir
    End Function

End Module
