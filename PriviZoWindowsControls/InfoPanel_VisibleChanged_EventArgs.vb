''' <summary>
''' Carries one Boolean visibility flag for an event, set only through a constructor and False by
''' default.
''' </summary>
Public Class InfoPanel_VisibleChanged_EventArgs : Inherits EventArgs

  Private m_Visible As Boolean = False

  Public Sub New()
    Me.New(False)
  End Sub

  Public Sub New(ByVal isVisible As Boolean)
    m_Visible = isVisible
  End Sub

  Public ReadOnly Property Visible() As Boolean
    Get
      Return m_Visible
    End Get
  End Property

End Class
