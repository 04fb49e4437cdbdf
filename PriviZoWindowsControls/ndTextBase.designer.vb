<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ndTextBase
  Inherits System.Windows.Forms.UserControl

  'UserControl 覆写 Dispose 以清理元件清单。
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  '为 Windows Form 设计工具的必要项
  Private components As System.ComponentModel.IContainer

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.m_TextBox = New System.Windows.Forms.TextBox()
    Me.m_Button1 = New System.Windows.Forms.Button()
    Me.m_Button2 = New System.Windows.Forms.Button()
    Me.m_Button3 = New System.Windows.Forms.Button()
    Me.m_ButtonMore = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'm_TextBox
    '
    Me.m_TextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.m_TextBox.Location = New System.Drawing.Point(6, 5)
    Me.m_TextBox.Name = "m_TextBox"
    Me.m_TextBox.Size = New System.Drawing.Size(138, 14)
    Me.m_TextBox.TabIndex = 0
    '
    'm_Button1, m_Button2, m_Button3, m_ButtonMore
    '
    For Each b As System.Windows.Forms.Button In New System.Windows.Forms.Button() {Me.m_Button1, Me.m_Button2, Me.m_Button3, Me.m_ButtonMore}
      b.FlatStyle = System.Windows.Forms.FlatStyle.Flat
      b.FlatAppearance.BorderSize = 0
      b.Size = New System.Drawing.Size(19, 19)
      b.TabStop = False
      b.Visible = False
    Next
    Me.m_Button1.Name = "m_Button1"
    Me.m_Button2.Name = "m_Button2"
    Me.m_Button3.Name = "m_Button3"
    Me.m_ButtonMore.Name = "m_ButtonMore"
    Me.m_ButtonMore.Text = "..."
    '
    'ndTextBase
    '
    Me.BackColor = System.Drawing.SystemColors.Window
    Me.Controls.Add(Me.m_TextBox)
    Me.Controls.Add(Me.m_Button1)
    Me.Controls.Add(Me.m_Button2)
    Me.Controls.Add(Me.m_Button3)
    Me.Controls.Add(Me.m_ButtonMore)
    Me.Name = "ndTextBase"
    Me.Size = New System.Drawing.Size(150, 24)
    Me.ResumeLayout(False)
    Me.PerformLayout()
  End Sub

  Friend WithEvents m_ButtonMore As System.Windows.Forms.Button
  Friend WithEvents m_Button3 As System.Windows.Forms.Button
  Friend WithEvents m_Button2 As System.Windows.Forms.Button
  Friend WithEvents m_Button1 As System.Windows.Forms.Button
  Friend WithEvents m_TextBox As System.Windows.Forms.TextBox

End Class
