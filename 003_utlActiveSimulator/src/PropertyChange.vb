''' <summary>
''' Serializable base type implementing INotifyPropertyChanged; subclasses raise its event through
''' the protected OnPropertyChanged helper.
''' </summary>
<Serializable()>
Public Class PropertyChange
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Passes the given name unchanged into the event arguments, so callers must supply the exact
    ''' property name.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(name))
    End Sub

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
