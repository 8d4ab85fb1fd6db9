' Two-way converter between a Boolean and Visibility. False maps to Hidden, so the element keeps
' its layout space rather than collapsing.
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class VisibleConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            ' This is a late-bound comparison; a value that can't be compared with True throws,
            ' and the method returns Nothing.
            If value = True Then
                Return Visibility.Visible
            Else
                Return Visibility.Hidden
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Anything other than Visible, including Collapsed, converts back to False.
        If value = Visibility.Visible Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
End Namespace
