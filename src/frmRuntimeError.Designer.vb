Partial Class frmRuntimeError
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents cmdSend As System.Windows.Forms.Button
    Friend WithEvents cmdChiudi As System.Windows.Forms.Button
    Friend WithEvents lblEtichetta As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents PD As System.Drawing.Printing.PrintDocument
    Friend WithEvents PPW As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents cmdSaveToFile As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmRuntimeError))
        Me.PD = New System.Drawing.Printing.PrintDocument
        Me.cmdChiudi = New System.Windows.Forms.Button
        Me.txtMessage = New System.Windows.Forms.TextBox
        Me.PPW = New System.Windows.Forms.PrintPreviewDialog
        Me.cmdSend = New System.Windows.Forms.Button
        Me.cmdPrint = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblEtichetta = New System.Windows.Forms.Label
        Me.cmdSaveToFile = New System.Windows.Forms.Button
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmdChiudi
        '
        Me.cmdChiudi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdChiudi.Image = CType(resources.GetObject("cmdChiudi.Image"), System.Drawing.Image)
        Me.cmdChiudi.Location = New System.Drawing.Point(552, 352)
        Me.cmdChiudi.Name = "cmdChiudi"
        Me.cmdChiudi.Size = New System.Drawing.Size(80, 40)
        Me.cmdChiudi.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdChiudi, "Close this window")
        '
        'txtMessage
        '
        Me.txtMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMessage.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMessage.Location = New System.Drawing.Point(8, 56)
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.ReadOnly = True
        Me.txtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtMessage.Size = New System.Drawing.Size(624, 288)
        Me.txtMessage.TabIndex = 0
        Me.txtMessage.Text = ""
        '
        'PPW
        '
        Me.PPW.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PPW.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PPW.ClientSize = New System.Drawing.Size(400, 300)
        Me.PPW.Document = Me.PD
        Me.PPW.Enabled = True
        Me.PPW.Icon = CType(resources.GetObject("PPW.Icon"), System.Drawing.Icon)
        Me.PPW.Location = New System.Drawing.Point(82, 17)
        Me.PPW.MinimumSize = New System.Drawing.Size(375, 250)
        Me.PPW.Name = "PPW"
        Me.PPW.TransparencyKey = System.Drawing.Color.Empty
        Me.PPW.Visible = False
        '
        'cmdSend
        '
        Me.cmdSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSend.Image = CType(resources.GetObject("cmdSend.Image"), System.Drawing.Image)
        Me.cmdSend.Location = New System.Drawing.Point(248, 352)
        Me.cmdSend.Name = "cmdSend"
        Me.cmdSend.Size = New System.Drawing.Size(72, 40)
        Me.cmdSend.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdSend, "Create an EMail message ready to be sent to GalroVia")
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdPrint.Image = CType(resources.GetObject("cmdPrint.Image"), System.Drawing.Image)
        Me.cmdPrint.Location = New System.Drawing.Point(88, 352)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(72, 40)
        Me.cmdPrint.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdPrint, "Print error message")
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 40)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'lblEtichetta
        '
        Me.lblEtichetta.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEtichetta.Location = New System.Drawing.Point(48, 8)
        Me.lblEtichetta.Name = "lblEtichetta"
        Me.lblEtichetta.Size = New System.Drawing.Size(584, 40)
        Me.lblEtichetta.TabIndex = 2
        Me.lblEtichetta.Text = "(runtime)"
        '
        'cmdSaveToFile
        '
        Me.cmdSaveToFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveToFile.Image = CType(resources.GetObject("cmdSaveToFile.Image"), System.Drawing.Image)
        Me.cmdSaveToFile.Location = New System.Drawing.Point(168, 352)
        Me.cmdSaveToFile.Name = "cmdSaveToFile"
        Me.cmdSaveToFile.Size = New System.Drawing.Size(72, 40)
        Me.cmdSaveToFile.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdSaveToFile, "Save error message to text file")
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.Image = CType(resources.GetObject("cmdCopy.Image"), System.Drawing.Image)
        Me.cmdCopy.Location = New System.Drawing.Point(8, 352)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(72, 40)
        Me.cmdCopy.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cmdCopy, "Copy error message to clipboard")
        '
        'frmRuntimeError
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdChiudi
        Me.ClientSize = New System.Drawing.Size(640, 397)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblEtichetta)
        Me.Controls.Add(Me.cmdChiudi)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.cmdSend)
        Me.Controls.Add(Me.txtMessage)
        Me.Controls.Add(Me.cmdSaveToFile)
        Me.Controls.Add(Me.cmdCopy)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(432, 264)
        Me.Name = "frmRuntimeError"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Runtime Error"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
