' Shows the view model's welcome page in an embedded browser and reports back whether the browser
' is tall enough to count as active. The page loads when the data context is set and again on each
' later welcomeHTML change, while every size change feeds setActiveWebpage.
Imports System.Windows.Controls
Imports System.Windows

Namespace UserControl
Partial Public Class dash_Title

    ''' <summary>
    ''' The browser shows ui.welcomeHTML: now, and again whenever the view model picks another page.
    ''' </summary>
    Private Sub dash_Title_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        Dim vm As utlive_ViewModel = TryCast(e.NewValue, utlive_ViewModel)
        If vm Is Nothing Then Return
        ' Navigation is queued through the control's dispatcher so it runs on the UI thread,
        ' whichever thread raises the change.
        AddHandler vm.ui.PropertyChanged, Sub(s, pe) If pe.PropertyName = "welcomeHTML" Then Dispatcher.BeginInvoke(Sub() ShowWelcome(vm.ui.welcomeHTML))
        ShowWelcome(vm.ui.welcomeHTML)
    End Sub

    Private Sub ShowWelcome(page As String)
        Try
            ' VB treats Nothing as equal to String.Empty, so a null or empty page leaves the
            ' browser as it is, and a page the Uri constructor rejects is caught.
            If page <> String.Empty Then welcomeBrowser.Navigate(New Uri(page))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub welcomeBrowser_Navigated(sender As Object, e As Navigation.NavigationEventArgs) Handles welcomeBrowser.Navigated
        welcomeBrowser.Refresh()
    End Sub

    Private Sub welcomeBrowser_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles welcomeBrowser.SizeChanged

        Dim vm As utlive_ViewModel = Me.DataContext

        If Not vm Is Nothing Then

            ' ActualHeight is rounded to a whole number here, so 199.6 becomes 200 and passes the
            ' test below.
            Dim realSize As Int32 = welcomeBrowser.ActualHeight

            If realSize >= 200 Then
                vm.ui.setActiveWebpage.Execute(True)
            Else
                vm.ui.setActiveWebpage.Execute(False)
            End If
        End If
    End Sub
End Class
End Namespace
