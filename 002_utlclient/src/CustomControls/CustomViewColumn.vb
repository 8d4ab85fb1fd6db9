' Adds a PercentageWidth dependency property to a grid view column; this class stores the value
' but never reads it.
Imports System.Windows

Namespace CustomControls
Public Class CustomViewColumn
  Inherits System.Windows.Controls.GridViewColumn

  ''' <summary>
  ''' Registered as a Double with a default of 100.0, so an unset column reports 100.
  ''' </summary>
  Public Shared PercentageWidthProperty As DependencyProperty = _
    DependencyProperty.Register( _
    "PercentageWidth", _
    GetType(Double), _
    GetType(CustomViewColumn), _
    New FrameworkPropertyMetadata( _
      CDbl(100.0), _
      FrameworkPropertyMetadataOptions.AffectsRender))

  Public Property PercentageWidth() As Double
    Get
      Return CDbl(GetValue(PercentageWidthProperty))
    End Get
    Set(ByVal value As Double)
      SetValue(PercentageWidthProperty, value)
    End Set
  End Property

End Class
End Namespace
