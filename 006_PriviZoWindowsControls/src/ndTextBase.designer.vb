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

  Friend WithEvents m_ButtonMore As System.Windows.Forms.Button
  Friend WithEvents m_Button3 As System.Windows.Forms.Button
  Friend WithEvents m_Button2 As System.Windows.Forms.Button
  Friend WithEvents m_Button1 As System.Windows.Forms.Button
  Friend WithEvents m_TextBox As System.Windows.Forms.TextBox

End Class
