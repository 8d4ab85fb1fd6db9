''' <summary>
''' Raises PropertyChanged with the given property name so bound views refresh; subclasses call
''' OnPropertyChanged after changing a property.
''' </summary>
<Serializable()> Public Class PropertyChange
  Implements System.ComponentModel.INotifyPropertyChanged

  Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
    Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

  Protected Sub OnPropertyChanged(ByVal name As String)

    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(name))

  End Sub

End Class
