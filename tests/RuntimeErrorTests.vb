Imports System.Drawing
Imports System.Drawing.Printing
Imports SolutionBackup

''' <summary>
''' The error dialog's buttons, on the dialog as Errors.ErrorMessage shows it.
''' </summary>
Public Class RuntimeErrorTests

    ''' <summary>
    ''' Shows the dialog for an exception, presses the button and closes the dialog. Mono's file
    ''' dialog saves as saveTo, a print preview goes to preview, and each box is answered OK and
    ''' its caption kept. Returns the report that the dialog showed.
    ''' </summary>
    Private Shared Function Press(ByVal button As String, ByVal captions As List(Of String), Optional ByVal saveTo As String = Nothing, Optional ByVal preview As Action(Of PrintPreviewDialog) = Nothing) As String
        Dim report As String = Nothing
        Answering(Sub(f)
                      If f.Name = "frmRuntimeError" Then
                          ' The report is read before any button is pressed, as the dialog first
                          ' shows it.
                          report = Find(Of TextBox)(f, Function(t) t.Name = "txtMessage").Text
                          Click(f, button)
                          ' Closing the dialog ends ErrorMessage's ShowDialog, which lets
                          ' Answering return.
                          Click(f, "cmdChiudi")
                      ElseIf TypeOf f Is PrintPreviewDialog Then
                          preview(DirectCast(f, PrintPreviewDialog))
                          f.Close()
                      ElseIf f.Text = "Save error to file..." Then
                          SaveAs(f, saveTo)
                      Else
                          ' Any other window is a message box; its caption is kept so each test
                          ' can count the boxes.
                          captions.Add(f.Text)
                          Click(f, "OK")
                      End If
                  End Sub,
                  Sub() Errors.ErrorMessage(New InvalidOperationException("The backup failed")))
        Assert.Contains("System.InvalidOperationException: The backup failed", report)
        Return report
    End Function

    <Fact>
    Public Sub Copy_PutsTheReportOnTheClipboard()
        Dim captions As New List(Of String)
        Dim report As String = Press("cmdCopy", captions)

        ' The copied text must equal the dialog's text exactly.
        Assert.Equal(report, Clipboard.GetText())
        ' Copying shows exactly one box, captioned with the add-in's name and version.
        Assert.Equal({Errors.GetNameAndVersion()}, captions)
    End Sub

    <Fact>
    Public Sub Save_WritesTheReportToTheChosenFile()
        Dim fileName As String = Path.Combine(TempFolder(), "error.txt")
        Dim report As String = Press("cmdSaveToFile", New List(Of String), saveTo:=fileName)

        Assert.Equal(report, File.ReadAllText(fileName))
    End Sub

    <Fact>
    Public Sub Print_PreviewsTheReportOnOneLandscapePageWithNarrowMargins()
        Dim pages As New List(Of PrintPageEventArgs)
        Press("cmdPrint", New List(Of String), preview:=Sub(dialog)
                                                            ' The handler is added only after the preview has
                                                            ' rendered, so invalidating and refreshing draws it
                                                            ' again and raises PrintPage into the list.
                                                            AddHandler dialog.Document.PrintPage, Sub(s, e) pages.Add(e)
                                                            dialog.PrintPreviewControl.InvalidatePreview()
                                                            dialog.PrintPreviewControl.Refresh()
                                                        End Sub)

        Dim page As PrintPageEventArgs = Assert.Single(pages)
        Assert.False(page.HasMorePages)
        Assert.True(page.PageSettings.Landscape)
        ' 0.4 inch on each side of the page turned to landscape (Mono reports PageBounds unturned).
        Dim size As Size = page.PageBounds.Size
        ' Bounds are in hundredths of an inch, so 40 is 0.4 inch. For a Letter page of 850 by
        ' 1100, landscape gives 1100 by 850 and MarginBounds (40, 40, 1020, 770).
        Assert.Equal(New Rectangle(40, 40, Math.Max(size.Width, size.Height) - 80, Math.Min(size.Width, size.Height) - 80), page.MarginBounds)
    End Sub

    <Fact>
    Public Sub Send_MailsTheReportToSupport()
        Dim outbox As String = Path.Combine(TempFolder(), "outbox.txt")
        ' With this variable set, the mail is expected in this file, read back below.
        Environment.SetEnvironmentVariable("MAPI_OUTBOX", outbox)
        Dim captions As New List(Of String)
        Try
            Dim report As String = Press("cmdSend", captions)

            Dim mail As String = File.ReadAllText(outbox)
            ' Recipient and subject come first, each line ending in LF only.
            Assert.StartsWith("To: GalroVia <support@mail.example>" & vbLf & "Subject: " & Errors.GetNameAndVersion() & " - Runtime error" & vbLf, mail)
            Assert.Contains(report, mail)
            Assert.Empty(captions)
        Finally
            ' Cleared in Finally so a later test, such as the next one, runs with no outbox even
            ' when this one fails.
            Environment.SetEnvironmentVariable("MAPI_OUTBOX", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub Send_WithNoMailClientOutbox_ShowsTheFailureBox()
        Dim captions As New List(Of String)
        Press("cmdSend", captions)

        ' Without the outbox the send fails, and the failure shows exactly one box.
        Assert.Single(captions)
    End Sub

    <Fact>
    Public Sub CreateEMailMessage_SendsAttachmentsAndReportsAMessageItCannotBuild()
        Dim outbox As String = Path.Combine(TempFolder(), "outbox.txt")
        Environment.SetEnvironmentVariable("MAPI_OUTBOX", outbox)
        Dim withFile As New Mapi.MailMessage
        ' AttachmentCollection has no Add of its own, so the item goes in through CollectionBase's
        ' IList.
        DirectCast(withFile.attachments, IList).Add(New Mapi.Attachment With {.pathName = "/tmp/report.txt"})
        ' A message with no body cannot be built, so the second call returns MAPI_E_FAILURE.
        Dim withoutBody As New Mapi.MailMessage With {.body = Nothing}
        Dim sent, failed As Mapi.MapiErrorsEnum
        Dim captions As New List(Of String)
        Try
            Answering(Sub(f)
                          captions.Add(f.Text)
                          Click(f, "OK")
                      End Sub,
                      Sub()
                          sent = withFile.CreateEMailMessage()
                          failed = withoutBody.CreateEMailMessage()
                      End Sub)
        Finally
            Environment.SetEnvironmentVariable("MAPI_OUTBOX", Nothing)
        End Try

        Assert.Equal(Mapi.MapiErrorsEnum.SUCCESS_SUCCESS, sent)
        Assert.Equal(Mapi.MapiErrorsEnum.MAPI_E_FAILURE, failed)
        ' The attachment's path is the mail's last line.
        Assert.EndsWith(vbLf & "/tmp/report.txt" & vbLf, File.ReadAllText(outbox))
        ' Only the failed message shows a box; the sent one shows none.
        Assert.Single(captions)
    End Sub

    <Fact>
    Public Sub ErrorMessage_ShowsTheDialogInTheSizeAndPlaceItWasLeftIn()
        Dim shown As Rectangle
        Answering(Sub(f)
                      ' The first dialog is moved and resized, then closed; ErrorMessage saves
                      ' these bounds after ShowDialog returns.
                      f.SetBounds(30, 40, 600, 300)
                      Click(f, "cmdChiudi")
                  End Sub, Sub() Errors.ErrorMessage(New Exception("first")))
        Answering(Sub(f)
                      shown = f.Bounds
                      Click(f, "cmdChiudi")
                  End Sub, Sub() Errors.ErrorMessage(New Exception("second")))

        ' The second dialog opens at the saved bounds, because the handler applies them on Load
        ' and switches to manual placement.
        Assert.Equal(New Rectangle(30, 40, 600, 300), shown)
    End Sub

End Class
