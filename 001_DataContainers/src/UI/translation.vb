' Holds the list of language_settings entries as one replaceable, observable collection.
Imports System.Collections.ObjectModel

Namespace UI
<Serializable()>
Public Class translation
	Inherits PropertyChange

    Private _languageList As ObservableCollection(Of language_settings) = New ObservableCollection(Of language_settings)
    Public Property languageList() As ObservableCollection(Of language_settings)
        Get
            Return _languageList
        End Get
        Set(ByVal value As ObservableCollection(Of language_settings))
            _languageList = value
            OnPropertyChanged("languageList")
        End Set
    End Property

End Class
End Namespace
