' The engines are singletons and read ApplicationData from the environment: the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Temporary folders for the tests' own data.
''' </summary>
Public Module TestData
    Public Function NewFolder() As String
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "utlive-tests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Return dir
    End Function
End Module
