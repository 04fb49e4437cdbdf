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

  Event InfoPanelVisibleChanged(ByVal Sender As Object, _
                                      ByVal e As InfoPanel_VisibleChanged_EventArgs)
#End Region

#Region "定义给Property用的变数"
  Private m_MousePoint As Point
  Private m_MouseDown As Boolean

  Private m_MinWidth As Integer
  Private m_InfoPanelVisible As Boolean
  Private m_InfoText As String

#End Region

  Property Button1() As Boolean
  Property Button2() As Boolean
  Property Button3() As Boolean
  Property Button4() As Boolean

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
  Public Property ButtonPanelEnabled As Boolean

  Property ndInfoTitle() As String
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

End Class
