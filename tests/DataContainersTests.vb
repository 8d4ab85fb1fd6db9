Imports DataContainers
Imports DataContainers.fltinfo
Imports Xunit

Public Class ScheduleFileTests
    <Fact>
    Public Sub EncryptedScheduleRoundTripsAndParses()
        Dim dir = TestData.NewFolder()
        Dim plain = IO.Path.Combine(dir, "plain.txt")
        Dim enc = IO.Path.Combine(dir, "utl_airlines.utl")
        IO.File.WriteAllText(plain, ";Test|2" & vbCrLf & "US|US|1892|320|EWR|EWR|1100|1100|JFK|JFK|1224|1224|7" & vbCrLf)
        Dim fp As New UI.FileProtection
        fp.EncryptToFile(plain, enc)
        Assert.NotEqual(IO.File.ReadAllBytes(plain), IO.File.ReadAllBytes(enc))
        Dim lines As New List(Of String)
        Using rdr = fp.DecryptFromFile(enc)
            While Not rdr.EndOfStream
                lines.Add(rdr.ReadLine())
            End While
        End Using
        Assert.Equal(";Test|2", lines(0))
        Dim f As New flight_schedule(lines(1))
        Assert.Equal("US", f.cCode)
        Assert.Equal(1892, f.fltnum)
        Assert.Equal("JFK", f.arr)
        Assert.Equal(1224, f.aZulu)
        Assert.Equal(7, f.acftID)
    End Sub
End Class
