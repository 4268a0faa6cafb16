Partial Class frmNodeColorKey

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Attaches the load handler once the designer has built the controls.
        AddHandler Me.Load, AddressOf frmNodeColorKey_Load
    End Sub

End Class
