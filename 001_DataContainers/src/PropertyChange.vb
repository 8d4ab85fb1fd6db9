Imports System.ComponentModel

''' <summary>
''' Informationen sowie Methoden und Funktionen zum übergeben von Werten an ein Bindable GUI mittels der
''' INotifyPropertyChanged Methodik.
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class PropertyChange
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Derived classes pass the property name. Bound controls match on this string, so it has to
    ''' equal the property's name exactly.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
