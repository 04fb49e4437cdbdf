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

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
    Me.pnlTools = New System.Windows.Forms.Panel()
    Me.ndButton1 = New ndButton()
    Me.ndButton2 = New ndButton()
    Me.ndButton3 = New ndButton()
    Me.ndButton4 = New ndButton()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.ndPanel1 = New ndLayoutPanel()
    Me.Spliter = New System.Windows.Forms.PictureBox()
    Me.ndPanel2 = New ndLayoutPanel()
    Me.ndPanel3 = New ndLayoutPanel()
    Me.pnlStatus = New ndLayoutPanel()
    Me.lbl_Status_Left = New System.Windows.Forms.Label()
    Me.lbl_Status_Right = New ndLabel()
    Me.TableLayoutPanel2.SuspendLayout()
    Me.TableLayoutPanel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'TableLayoutPanel2: the tool panel, the panels and the status panel, one above the other
    '
    Me.TableLayoutPanel2.ColumnCount = 1
    Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel2.RowCount = 3
    Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
    Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
    Me.TableLayoutPanel2.Controls.Add(Me.pnlTools, 0, 0)
    Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel1, 0, 1)
    Me.TableLayoutPanel2.Controls.Add(Me.pnlStatus, 0, 2)
    Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
    '
    'pnlTools: the four tool buttons, hidden until Button1..Button4 show them
    '
    Me.pnlTools.Controls.Add(Me.ndButton1)
    Me.pnlTools.Controls.Add(Me.ndButton2)
    Me.pnlTools.Controls.Add(Me.ndButton3)
    Me.pnlTools.Controls.Add(Me.ndButton4)
    Me.pnlTools.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlTools.Margin = New System.Windows.Forms.Padding(0)
    Me.pnlTools.Name = "pnlTools"
    Me.ndButton1.Location = New System.Drawing.Point(4, 3)
    Me.ndButton1.Name = "ndButton1"
    Me.ndButton2.Location = New System.Drawing.Point(84, 3)
    Me.ndButton2.Name = "ndButton2"
    Me.ndButton3.Location = New System.Drawing.Point(164, 3)
    Me.ndButton3.Name = "ndButton3"
    Me.ndButton4.Location = New System.Drawing.Point(244, 3)
    Me.ndButton4.Name = "ndButton4"
    For Each b As ndButton In New ndButton() {Me.ndButton1, Me.ndButton2, Me.ndButton3, Me.ndButton4}
      b.Size = New System.Drawing.Size(75, 26)
      b.Visible = False
    Next
    '
    'TableLayoutPanel1: ndPanel1, the Spliter, and ndPanel2 above ndPanel3
    '
    Me.TableLayoutPanel1.ColumnCount = 3
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 4.0!))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.RowCount = 2
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
    Me.TableLayoutPanel1.Controls.Add(Me.ndPanel1, 0, 0)
    Me.TableLayoutPanel1.SetRowSpan(Me.ndPanel1, 2)
    Me.TableLayoutPanel1.Controls.Add(Me.Spliter, 1, 0)
    Me.TableLayoutPanel1.SetRowSpan(Me.Spliter, 2)
    Me.TableLayoutPanel1.Controls.Add(Me.ndPanel2, 2, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.ndPanel3, 2, 1)
    Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.ndPanel1.Name = "ndPanel1"
    Me.ndPanel2.Name = "ndPanel2"
    Me.ndPanel3.Name = "ndPanel3"
    Me.Spliter.BackColor = System.Drawing.SystemColors.ControlDark
    Me.Spliter.Cursor = System.Windows.Forms.Cursors.VSplit
    Me.Spliter.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Spliter.Margin = New System.Windows.Forms.Padding(0)
    Me.Spliter.Name = "Spliter"
    '
    'pnlStatus: lbl_Status_Left, with lbl_Status_Right at its right
    '
    Me.pnlStatus.Controls.Add(Me.lbl_Status_Left)
    Me.pnlStatus.Controls.Add(Me.lbl_Status_Right)
    Me.pnlStatus.Margin = New System.Windows.Forms.Padding(0)
    Me.pnlStatus.Name = "pnlStatus"
    Me.lbl_Status_Left.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lbl_Status_Left.Name = "lbl_Status_Left"
    Me.lbl_Status_Left.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.lbl_Status_Right.Dock = System.Windows.Forms.DockStyle.Right
    Me.lbl_Status_Right.Name = "lbl_Status_Right"
    Me.lbl_Status_Right.ndAutoSize = True
    Me.lbl_Status_Right.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.lbl_Status_Right.Visible = False
    '
    'ndLayoutContainer
    '
    Me.Controls.Add(Me.TableLayoutPanel2)
    Me.Name = "ndLayoutContainer"
    Me.Size = New System.Drawing.Size(600, 400)
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.TableLayoutPanel2.ResumeLayout(False)
    Me.ResumeLayout(False)
  End Sub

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
