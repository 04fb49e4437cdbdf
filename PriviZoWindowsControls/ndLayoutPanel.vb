' Defines a panel that fills its parent. The constructor docks it to Fill and turns on full redraw
' on resize, and a read-only Dock hides the base property from the designer and from code that
' uses this type. A ParentControlDesigner subclass holds an ndLayoutContainer field.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

''' <summary>
''' 自定版面面板。
''' </summary>
< _
ComVisible(True), _
ToolboxItem(False), _
ClassInterface(ClassInterfaceType.AutoDispatch), _
Docking(DockingBehavior.Never) _
 > _
 Public Class ndLayoutPanel : Inherits Panel

  Public Sub New()
    MyBase.New()
    MyBase.Dock = DockStyle.Fill
    ' ResizeRedraw makes every size change repaint the whole panel, not just the newly exposed
    ' strip.
    MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
  End Sub

  ''' <summary>
  ''' Dock属性已看不见、编译器浏览时不可编辑、设计时，使设计器无法将Dock序列化。
  ''' </summary>
  <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Shadows ReadOnly Property Dock() As DockStyle
    Get
      ' The base Dock was set to Fill through MyBase in the constructor, so this fixed answer
      ' matches it.
      Return DockStyle.Fill
    End Get
  End Property

End Class

' 从 System.Windows.Forms.Design.ParentControlDesigner 衍生的设计器
Friend Class ndLayoutContainerDesigner : Inherits ParentControlDesigner

  Private m_ndLayoutContainer As ndLayoutContainer

End Class
