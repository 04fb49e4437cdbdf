<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ndLayoutContainer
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

  Friend WithEvents ndPanel1 As ndLayoutPanel
  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents ndPanel3 As ndLayoutPanel
  Friend WithEvents pnlTools As System.Windows.Forms.Panel
  Friend WithEvents ndButton3 As ndButton
  Friend WithEvents ndButton1 As ndButton
  Friend WithEvents Spliter As System.Windows.Forms.PictureBox
  Friend WithEvents ndButton4 As ndButton
  Friend WithEvents ndButton2 As ndButton
  Friend WithEvents lbl_Status_Left As System.Windows.Forms.Label
  Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents pnlStatus As ndLayoutPanel
  Friend WithEvents lbl_Status_Right As ndLabel
  Friend WithEvents ndPanel2 As ndLayoutPanel

End Class
