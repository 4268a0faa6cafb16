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
End Class
