''' <summary>
''' Modeless progress window for a ZipBackup run. It listens to that instance's events and forwards
''' Cancel to it.
''' </summary>
Public Class frmProgress

    ''' <summary>
    ''' Used only by the designer. Callers must pass the ZipBackup to follow.
    ''' </summary>
    Private Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private WithEvents compressionClass As ZipBackup

    Public Sub New(ByVal compressionClass As ZipBackup)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.compressionClass = compressionClass
        If Not compressionClass.ProgressBarOwner Is Nothing Then Me.Owner = compressionClass.ProgressBarOwner
        Me.TopLevel = True
        Me.StartPosition = FormStartPosition.CenterScreen
        ' The window is shown at once, and DoEvents lets it paint before the archiving loop, which
        ' runs on the same thread, takes over.
        Me.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Hides Form.Text: through a frmProgress reference this returns the label text, not the
    ''' caption.
    ''' </summary>
    ReadOnly Property Text() As String
        Get
            Return lblMessaggio.Text
        End Get
    End Property
    ReadOnly Property Value() As Integer
        Get
            Return PB.Value
        End Get
    End Property
    Private Sub cmdAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnnulla.Click
        ' Only raises a flag. The archive loop checks it after each file, so the current file is
        ' still written in full.
        compressionClass.Cancel()
    End Sub

    Public Sub OnCompressionStarted(ByVal sender As Object, ByVal e As System.EventArgs) Handles compressionClass.CompressionStarted
        PB.Value = 0
    End Sub

    Public Sub OnCompressionProgress(ByVal sender As Object, ByVal e As ZipBackup.CompressionProgressEventArgs) Handles compressionClass.CompressionProgress
        ' Percentage of all bytes written so far, e.g. 150000 of 600000 bytes gives 25; with no
        ' bytes at all every file is already done.
        PB.Value = If(e.TotalBytes = 0, 100, e.BytesRead * 100 \ e.TotalBytes)
        lblMessaggio.Text = e.Filename
        Application.DoEvents()
    End Sub
    Public Sub OnCompressionCompleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles compressionClass.CompressionCompleted
        ' Nothing else keeps a reference to this window, so this is where it goes away.
        Me.Close()
    End Sub
End Class
