''' <summary>
''' The program's start: Application.xaml gives the resources (the root view model "utlvm", the
''' theme, the list and slider styles) and opens PrimaryWindow.
''' </summary>
Class Application

End Class
