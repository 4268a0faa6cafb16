<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNodeColorKey
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Friend _components As System.ComponentModel.IContainer

    Friend WithEvents PnlColorOK As System.Windows.Forms.Panel
    Friend WithEvents LblColorOK As System.Windows.Forms.Label
    Friend WithEvents LblColorOKNotes As System.Windows.Forms.Label
    Friend WithEvents pnlColorOKNotes As System.Windows.Forms.Panel
    Friend WithEvents LblColorWarning As System.Windows.Forms.Label
    Friend WithEvents pnlColorWarning As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.PnlColorOK = New System.Windows.Forms.Panel()
        Me.LblColorOK = New System.Windows.Forms.Label()
        Me.LblColorOKNotes = New System.Windows.Forms.Label()
        Me.pnlColorOKNotes = New System.Windows.Forms.Panel()
        Me.LblColorWarning = New System.Windows.Forms.Label()
        Me.pnlColorWarning = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'PnlColorOK
        '
        Me.PnlColorOK.Location = New System.Drawing.Point(12, 12)
        Me.PnlColorOK.Name = "PnlColorOK"
        Me.PnlColorOK.Size = New System.Drawing.Size(24, 24)
        '
        'LblColorOK
        '
        Me.LblColorOK.AutoSize = True
        Me.LblColorOK.Location = New System.Drawing.Point(48, 17)
        Me.LblColorOK.Name = "LblColorOK"
        Me.LblColorOK.Text = "OK: the workbook opened and its links were traced"
        '
        'pnlColorOKNotes
        '
        Me.pnlColorOKNotes.Location = New System.Drawing.Point(12, 48)
        Me.pnlColorOKNotes.Name = "pnlColorOKNotes"
        Me.pnlColorOKNotes.Size = New System.Drawing.Size(24, 24)
        '
        'LblColorOKNotes
        '
        Me.LblColorOKNotes.AutoSize = True
        Me.LblColorOKNotes.Location = New System.Drawing.Point(48, 53)
        Me.LblColorOKNotes.Name = "LblColorOKNotes"
        Me.LblColorOKNotes.Text = "OK with a note: NOT IN LIST or NO LINKS"
        '
        'pnlColorWarning
        '
        Me.pnlColorWarning.Location = New System.Drawing.Point(12, 84)
        Me.pnlColorWarning.Name = "pnlColorWarning"
        Me.pnlColorWarning.Size = New System.Drawing.Size(24, 24)
        '
        'LblColorWarning
        '
        Me.LblColorWarning.AutoSize = True
        Me.LblColorWarning.Location = New System.Drawing.Point(48, 89)
        Me.LblColorWarning.Name = "LblColorWarning"
        Me.LblColorWarning.Text = "A problem: NO ACCESS, MISSING FROM PATH or CIRCULAR LINK"
        '
        'frmNodeColorKey
        '
        Me.ClientSize = New System.Drawing.Size(400, 120)
        Me.Controls.Add(Me.PnlColorOK)
        Me.Controls.Add(Me.LblColorOK)
        Me.Controls.Add(Me.pnlColorOKNotes)
        Me.Controls.Add(Me.LblColorOKNotes)
        Me.Controls.Add(Me.pnlColorWarning)
        Me.Controls.Add(Me.LblColorWarning)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNodeColorKey"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tree Node Color Key"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
