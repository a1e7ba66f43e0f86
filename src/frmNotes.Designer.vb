Partial Class frmNotes
    Inherits System.Windows.Forms.Form


    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(16, 8)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Size = New System.Drawing.Size(208, 224)
        Me.txtNotes.Text = ""
        Me.Controls.Add(Me.txtNotes)
        '
        'frmNotes
        '
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Notes"

    End Sub

End Class
