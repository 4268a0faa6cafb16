Partial Class frmNodeColorKey

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Attaches the load handler once the designer has built the controls.
        AddHandler Me.Load, AddressOf frmNodeColorKey_Load
    End Sub

    ''' <summary>
    ''' The panels take the tree's colours as they stand now, since TracerState's colours can change.
    ''' </summary>
    Private Sub frmNodeColorKey_Load(ByVal sender As Object, ByVal e As EventArgs)
        PnlColorOK.BackColor = TracerState.OkColor
        pnlColorOKNotes.BackColor = TracerState.InfoColor
        pnlColorWarning.BackColor = TracerState.ErrorColor
    End Sub

End Class
