''' <summary>
''' Shows a runtime error text and lets the user print it, copy it to the clipboard, save it to a
''' text file or send it by mail. The ErrorMessage property fills the text box that every one of
''' these actions reads. cmdSend_Click builds the mail body from that text and the versions of the
''' loaded assemblies. It then hands the body to MailMessage, and the MAPI result decides whether a
''' fallback message appears. Printing hooks pd_PrintPage, which draws the text in one pass.
''' </summary>
Friend NotInheritable Class frmRuntimeError

    Private printFont As New Font("Arial", 10)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Property ErrorMessage() As String
        Get
            Return txtMessage.Text
        End Get
        Set(ByVal Value As String)
            txtMessage.Text = Value
            ' Clears the selection so newly set text does not appear highlighted.
            txtMessage.SelectionLength = 0
        End Set
    End Property

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblEtichetta.Text = "An error occurred during program execution." + vbCrLf + _
            "It is possible to send an EMail message to developers team with a detailed description of the problem." + _
            "(this message will not contain any personal data)."
    End Sub
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrint.Click

        PD.DocumentName = "Runtime Error"
        ' Removing the handler first keeps exactly one subscription however many times the button
        ' is clicked, so each print event draws the page only once.
        RemoveHandler PD.PrintPage, AddressOf Me.pd_PrintPage
        AddHandler PD.PrintPage, AddressOf Me.pd_PrintPage
        PPW.Document.DocumentName = "Runtime Error"
        With PPW.Document.DefaultPageSettings
            .Landscape = True
            ' Page margins are in hundredths of an inch, so 40 on each side is 0.4 inch.
            .Margins.Top = 40
            .Margins.Bottom = 40
            .Margins.Left = 40
            .Margins.Right = 40
        End With
        PPW.ShowDialog()
    End Sub
    ''' <summary>
    ''' Draws the whole text from the top-left corner of the margin area. HasMorePages is False, so
    ''' text that runs past the first page is not continued.
    ''' </summary>
    Private Sub pd_PrintPage(ByVal sender As Object, ByVal ev As System.Drawing.Printing.PrintPageEventArgs)

        Dim margineSin As Single
        Dim margineSup As Single

        margineSin = ev.MarginBounds.Left
        margineSup = ev.MarginBounds.Top
        ' Empty text skips drawing and produces a blank page.
        If (txtMessage.Text <> "") Then
            ev.Graphics.DrawString(txtMessage.Text, printFont, Brushes.Black, margineSin, margineSup, New StringFormat)
        End If
        ev.HasMorePages = False

    End Sub

    Private Sub cmdChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChiudi.Click
        Me.Close()
    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Clipboard.SetDataObject(txtMessage.Text)
        MsgBox("Error message copied to clipboard.", MsgBoxStyle.Information, Errors.GetNameAndVersion())
    End Sub

    Private Sub cmdSaveToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveToFile.Click
        Dim fStream As System.IO.StreamWriter = Nothing
        Dim filSaveError As New SaveFileDialog
        Try

            With filSaveError
                .AddExtension = True
                .OverwritePrompt = True
                .Title = "Save error to file..."
                .Filter = "Text files (*.txt)|*.txt"
                ' The suggested name is built from the current date and the 24-hour time.
                .FileName = "Error_" & Now.ToString("yyyyMMdd_HHmm") & ".txt"
                If (.ShowDialog = DialogResult.OK) Then
                    ' Nothing is written when the dialog is cancelled, which leaves fStream as
                    ' Nothing.
                    fStream = New System.IO.StreamWriter(.OpenFile)
                    fStream.Write(txtMessage.Text)
                    fStream.Flush()
                End If
            End With

        Catch ex As Exception
            Errors.ErrorMessage(ex)
        Finally
            ' Closes the writer even when writing failed; the check covers both a cancelled dialog
            ' and a failed OpenFile.
            If fStream IsNot Nothing Then
                fStream.Close()
            End If
        End Try
    End Sub
    Private Sub cmdSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend.Click

        Dim mail As New SolutionBackup.Mapi.MailMessage

        ' Only one To recipient is added. The sender stays blank, so MailMessage sends no
        ' originator.
        mail.destinations.Add("support@mail.example", "GalroVia", SolutionBackup.Mapi.EMailAddressTypeEnum.To)

        mail.subject = Errors.GetNameAndVersion() & " - Runtime error"
        ' body starts empty, so these appends build the text from top to bottom; {0} is always the
        ' line break, and here {1} is the program name.
        mail.body &= String.Format("An error occurred on {1}.{0}", vbCrLf, "Solution Backup")
        mail.body &= String.Format("A trace of the error is included in this message;{0}", vbCrLf)
        mail.body &= String.Format("if you need to provide additional comments,{0}", vbCrLf)
        mail.body &= String.Format("please write them between lines below.{0}", vbCrLf)
        mail.body &= String.Format("---------------------------------------------------------------------------{0}", vbCrLf)
        ' Two empty lines between the dashed rulers leave room for the user's own comments.
        mail.body &= String.Format("{0}{0}", vbCrLf)
        mail.body &= String.Format("---------------------------------------------------------------------------{0}", vbCrLf)
        mail.body &= vbCrLf
        mail.body &= String.Format("Error description:{0}", vbCrLf)
        mail.body &= String.Format("------------------{0}", vbCrLf)
        mail.body &= txtMessage.Text
        mail.body &= String.Format("File versions:{0}", vbCrLf)
        mail.body &= String.Format("--------------{0}", vbCrLf)
        ' Lists every loaded assembly outside the global assembly cache with its name and version,
        ' so the mail records the application's own files.
        For Each a As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies
            If Not a.GlobalAssemblyCache Then
                mail.body &= String.Format("Name: {1}  - Version: {2}{0}", vbCrLf, a.GetName().Name, a.GetName().Version.ToString())
            End If
        Next

        Dim mapiResult As SolutionBackup.Mapi.MapiErrorsEnum

        ' CreateEMailMessage logs on, sends and frees its own memory; only its return code is
        ' checked here.
        mapiResult = mail.CreateEMailMessage()

        ' Any code other than success tells the user to copy the text and send it by hand, while
        ' success shows nothing.
        If mapiResult <> Mapi.MapiErrorsEnum.SUCCESS_SUCCESS Then
            MsgBox("Error creating mail message (" & mapiResult.ToString & ")." & vbCrLf &
                    "Copy error message to clipboard and send it manually to support@mail.example",
                    MsgBoxStyle.Critical, "")
        End If
    End Sub
End Class
