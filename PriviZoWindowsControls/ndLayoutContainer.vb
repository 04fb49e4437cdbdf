Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Design


''' <summary>
''' ParentControlDesigner lets the container host child controls dropped onto it at design time.
''' </summary>
<Designer(GetType(ndLayoutContainerDesigner))> _
Public Class ndLayoutContainer

#Region " 事件宣告"
  ''' <summary>
  ''' Raised for the four tool buttons; these events are distinct from the Boolean Button1 to
  ''' Button4 properties.
  ''' </summary>
  Event Button1_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)
  Event Button2_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)
  Event Button3_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)
  Event Button4_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)

  ''' <summary>
  ''' Raised from ndPanel1_VisibleChanged with the new value, but only when Panel1's Visible differs
  ''' from the value last stored in m_InfoPanelVisible.
  ''' </summary>
  Event InfoPanelVisibleChanged(ByVal Sender As Object, _
                                      ByVal e As InfoPanel_VisibleChanged_EventArgs)
#End Region

#Region "定义给Property用的变数"
  ''' <summary>
  ''' Where the mouse was pressed on the Spliter. It stays fixed for the whole drag, and each
  ''' MouseMove measures its X offset from this point.
  ''' </summary>
  Private m_MousePoint As Point
  ''' <summary>
  ''' True only between Spliter_MouseDown and Spliter_MouseUp, so moving the mouse over the Spliter
  ''' without a button held never resizes Panel1.
  ''' </summary>
  Private m_MouseDown As Boolean

  ''' <summary>
  ''' Lower bound for Panel1Width during a Spliter drag; Math.Max in Spliter_MouseMove never lets
  ''' the width fall below it.
  ''' </summary>
  Private m_MinWidth As Integer
  ''' <summary>
  ''' Last Visible value seen for ndPanel1. It starts False and is what InfoPanelVisible reports.
  ''' </summary>
  Private m_InfoPanelVisible As Boolean
  ''' <summary>
  ''' Title text drawn into ndPanel1 on each paint; it stays Nothing until ndInfoTitle is set.
  ''' </summary>
  Private m_InfoText As String

#End Region

  ''' <summary>
  ''' Each flag holds the value last written through its property, which the getter returns instead
  ''' of the inner control's Visible. A child control reads Visible as False while its parent is
  ''' hidden.
  ''' </summary>
  Private m_Button1, m_Button2, m_Button3, m_Button4, m_StatusRightVisible As Boolean

  ''' <summary>
  ''' Show or hide the tool buttons.
  ''' </summary>
  Property Button1() As Boolean
    Get
      Return m_Button1
    End Get
    Set(ByVal value As Boolean)
      m_Button1 = value
      ' The flag and the button's Visible are written together, so the getter keeps returning the
      ' requested state even while the container is hidden.
      Me.ndButton1.Visible = value
    End Set
  End Property
  Property Button2() As Boolean
    Get
      Return m_Button2
    End Get
    Set(ByVal value As Boolean)
      m_Button2 = value
      Me.ndButton2.Visible = value
    End Set
  End Property
  Property Button3() As Boolean
    Get
      Return m_Button3
    End Get
    Set(ByVal value As Boolean)
      m_Button3 = value
      Me.ndButton3.Visible = value
    End Set
  End Property
  Property Button4() As Boolean
    Get
      Return m_Button4
    End Get
    Set(ByVal value As Boolean)
      m_Button4 = value
      Me.ndButton4.Visible = value
    End Set
  End Property

  ''' <summary>
  ''' Enables or disables the inner button directly; there is no getter.
  ''' </summary>
  WriteOnly Property Button1Enabled() As Boolean
    Set(ByVal value As Boolean)
      Me.ndButton1.Enabled = value
    End Set
  End Property
  WriteOnly Property Button2Enabled() As Boolean
    Set(ByVal value As Boolean)
      Me.ndButton2.Enabled = value
    End Set
  End Property
  WriteOnly Property Button3Enabled() As Boolean
    Set(ByVal value As Boolean)
      Me.ndButton3.Enabled = value
    End Set
  End Property
  WriteOnly Property Button4Enabled() As Boolean
    Set(ByVal value As Boolean)
      Me.ndButton4.Enabled = value
    End Set
  End Property
  ''' <summary>
  ''' This changes only pnlTools.Enabled. Disabling the panel also disables every button inside it,
  ''' whatever the Button1Enabled to Button4Enabled setters last wrote.
  ''' </summary>
  Public Property ButtonPanelEnabled As Boolean
    Get
      Return Me.pnlTools.Enabled
    End Get
    Set(ByVal value As Boolean)
      Me.pnlTools.Enabled = value
    End Set
  End Property

  ''' <summary>
  ''' The title of the info panel (Panel1), drawn at its top.
  ''' </summary>
  Property ndInfoTitle() As String
    Get
      Return m_InfoText
    End Get
    Set(ByVal value As String)
      m_InfoText = value
      ' Invalidate makes ndPanel1 repaint, so ndPanel1_Paint draws the new title.
      Me.ndPanel1.Invalidate()
    End Set
  End Property
  WriteOnly Property ndStatusLeft() As String
    Set(ByVal value As String)
      Me.lbl_Status_Left.Text = value
    End Set
  End Property
  WriteOnly Property ndStatusRight() As String
    Set(ByVal value As String)
      Me.lbl_Status_Right.Text = value
    End Set
  End Property
  WriteOnly Property ndStatusRightIcon() As Image
    Set(ByVal value As Image)
      ' Passes the image to the status label's ndIconImage.
      Me.lbl_Status_Right.ndIconImage = value

    End Set
  End Property
  Public Property ndStatusRightVisible() As Boolean
    Get
      Return m_StatusRightVisible
    End Get
    Set(ByVal value As Boolean)
      m_StatusRightVisible = value
      ' As with the tool buttons, the stored flag is what the getter returns, not the label's own
      ' Visible.
      Me.lbl_Status_Right.Visible = value
    End Set
  End Property
  ''' <summary>
  ''' Content serialization makes the designer write the panel's children and settings. The
  ''' read-only panel itself is never replaced.
  ''' </summary>
  <Localizable(False)> <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> Public ReadOnly Property Panel1() As ndLayoutPanel
    Get
      Return Me.ndPanel1
    End Get
  End Property
  Public Property Panel1Width() As Integer
    Get
      ' Uses the Width of the first column style of TableLayoutPanel1. CInt rounds that Single,
      ' with halves going to even, so 150.5 reads back as 150.
      Return CInt(Me.TableLayoutPanel1.ColumnStyles(0).Width)
    End Get
    Set(ByVal value As Integer)
      Me.TableLayoutPanel1.ColumnStyles(0).Width = value
    End Set
  End Property
  <Localizable(False)> <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> Public ReadOnly Property Panel2() As ndLayoutPanel
    Get
      Return Me.ndPanel2
    End Get
  End Property
  <Localizable(False)> <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> Public ReadOnly Property Panel3() As ndLayoutPanel
    Get
      Return Me.ndPanel3
    End Get
  End Property


  <Localizable(False)> <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> Public ReadOnly Property PanelStatus() As ndLayoutPanel
    Get
      Return Me.pnlStatus
    End Get
  End Property

  ''' <summary>
  ''' Reports m_InfoPanelVisible; it is read-only here.
  ''' </summary>
  Public ReadOnly Property InfoPanelVisible() As Boolean
    Get
      Return m_InfoPanelVisible
    End Get
  End Property

  ''' <summary>
  ''' One handler serves all four inner buttons. It compares the sender by reference and raises the
  ''' matching event, passing on the inner button as the sender rather than this container.
  ''' </summary>
  Private Sub ndButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ndButton1.Click, ndButton2.Click, ndButton3.Click, ndButton4.Click
    If sender Is Me.ndButton1 Then RaiseEvent Button1_Click(sender, e)
    If sender Is Me.ndButton2 Then RaiseEvent Button2_Click(sender, e)
    If sender Is Me.ndButton3 Then RaiseEvent Button3_Click(sender, e)
    If sender Is Me.ndButton4 Then RaiseEvent Button4_Click(sender, e)
  End Sub

  ''' <summary>
  ''' Dragging the Spliter moves Panel1's right edge, never below m_MinWidth.
  ''' </summary>
  Private Sub Spliter_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Spliter.MouseDown
    m_MouseDown = True
    ' e.Location is relative to the Spliter, so later moves compare X values in that same space.
    m_MousePoint = e.Location
  End Sub

  Private Sub Spliter_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Spliter.MouseMove
    ' New width = current width + (e.X - press X), clamped to at least m_MinWidth. For example,
    ' width 200, pressed at X 3 and moved to X 10 gives 207; with m_MinWidth 100, a result of 90
    ' becomes 100.
    If m_MouseDown Then Me.Panel1Width = Math.Max(m_MinWidth, Me.Panel1Width + e.X - m_MousePoint.X)
  End Sub

  Private Sub Spliter_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Spliter.MouseUp
    ' Ending the drag here stops later MouseMove events from changing the width.
    m_MouseDown = False
  End Sub

  Private Sub ndPanel1_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ndPanel1.VisibleChanged
    ' Returns when the value matches the stored one, so the event is raised only once per real
    ' change.
    If Me.ndPanel1.Visible = m_InfoPanelVisible Then Return
    m_InfoPanelVisible = Me.ndPanel1.Visible
    RaiseEvent InfoPanelVisibleChanged(Me, New InfoPanel_VisibleChanged_EventArgs(m_InfoPanelVisible))
  End Sub

  Private Sub ndPanel1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles ndPanel1.Paint
    ' Repaints the title each time ndPanel1 paints, using the container's Font and ForeColor at
    ' the top left of the panel's client area.
    DrawText(e.Graphics, m_InfoText, Me.Font, Me.ForeColor, Me.ndPanel1.ClientRectangle, ContentAlignment.TopLeft)
  End Sub

End Class
