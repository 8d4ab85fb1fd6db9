' Holds a navaid's identity, frequency, region and location, either parsed from a comma-separated
' record or copied by Clone. The parsing constructor also marks navaids whose name contains RW0 to
' RW3 through skipNavaid.
Imports AviationMath
Public Class Navaid
    Implements ICloneable

    Public Property ident As String = String.Empty
    Public Property name As String = String.Empty
    Public Property region As String = String.Empty
    Public Property freq As String = String.Empty
    Public Property loc As Location
    Public Property skipNavaid As Boolean = False

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Reads fields 0, 1, 2, 6, 7 and 9. A failure is swallowed, so a record with fewer than ten
    ''' fields keeps skipNavaid False, because the name checks are never reached.
    ''' </summary>
    Public Sub New(inString As String)
        Try
        Dim splts() As String = inString.Split(",")
        Me.ident = splts(0).Trim
        Me.name = splts(1).Trim
        Me.freq = splts(2).Trim
        Dim lat As Double = Double.Parse(splts(6))
        Dim lon As Double = Double.Parse(splts(7))
        Me.loc = New Location(lat, lon)
        Me.region = splts(9).Trim

            ' InStr with CompareMethod.Text ignores case, so a name like "ils rw27" matches RW2;
            ' the first match exits the constructor.
            If InStr(name.Trim, "RW0", CompareMethod.Text) > 0 Then
                Me.skipNavaid = True
                Exit Sub
            End If

            If InStr(name.Trim, "RW1", CompareMethod.Text) > 0 Then
                Me.skipNavaid = True
                Exit Sub
            End If

            If InStr(name.Trim, "RW2", CompareMethod.Text) > 0 Then
                Me.skipNavaid = True
                Exit Sub
            End If

            If InStr(name.Trim, "RW3", CompareMethod.Text) > 0 Then
                Me.skipNavaid = True
                Exit Sub
            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim target As New Navaid
        target.ident = Me.ident
        target.name = Me.name
        target.freq = Me.freq
        target.region = Me.region
        target.loc = Me.loc.Clone

        Return target
    End Function
End Class
