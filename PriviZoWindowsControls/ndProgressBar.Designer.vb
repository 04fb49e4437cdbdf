Partial Class ndProgressBar

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    components = New System.ComponentModel.Container()
    Me.Name = "ndProgressBar"
    Me.Size = New System.Drawing.Size(200, 20)
  End Sub

End Class
