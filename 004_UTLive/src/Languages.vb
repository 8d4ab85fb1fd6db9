Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports DataContainers.UI

''' <summary>
''' The languages the program offers: those of Data\translation.xml in the data folder (a
''' serialized translation), else the built-in English texts alone.
''' </summary>
Public Module Languages

    ''' <summary>
    ''' Reads the list and gives each language its flag, Imagery\Flags\{flag}.png beside the
    ''' program, where that file is present. A missing or unreadable file gives English alone.
    ''' </summary>
    Public Function load_language_list(productPath As String) As ObservableCollection(Of language_settings)
        Dim langs As New ObservableCollection(Of language_settings)
        Try
            Dim filePath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive\Data\translation.xml"
            If IO.File.Exists(filePath) Then
                Using sr As New IO.StreamReader(filePath)
                    langs = CType(New XmlSerializer(GetType(translation)).Deserialize(sr), translation).languageList
                End Using
            End If
        Catch ex As Exception

        End Try
        If langs.Count = 0 Then langs.Add(New language_settings)

        For Each lang In langs
            If IO.File.Exists(productPath & "\Imagery\Flags\" & lang.flag.Trim & ".png") Then lang.setImageSource(productPath)
        Next
        Return langs
    End Function

    ''' <summary>
    ''' The language whose name (header) is the one given, as settings.currentLanguage holds it;
    ''' else the first of the list.
    ''' </summary>
    Public Function find_language(langs As IEnumerable(Of language_settings), name As String) As language_settings
        Dim choice As language_settings = langs.FirstOrDefault(Function(l) l.header = name)
        Return If(choice, langs.First)
    End Function

    ''' <summary>
    ''' A copy of the language as it is shown: in every text {lf} becomes a line break, {fs} the
    ''' active simulator's name and {title} the program's title.
    ''' </summary>
    Public Function shown_texts(lang As language_settings, fsName As String) As language_settings
        Dim shown = CType(lang.Clone, language_settings)
        For Each p In GetType(language_settings).GetProperties.Where(Function(x) Not x.IsDefined(GetType(XmlIgnoreAttribute), False) AndAlso x.PropertyType Is GetType(String))
            p.SetValue(shown, CStr(p.GetValue(lang)).Replace("{lf}", vbCrLf).Replace("{fs}", fsName).Replace("{title}", "utLive"))
        Next
        Return shown
    End Function

End Module
