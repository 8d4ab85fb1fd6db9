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

    ''' <summary>
    ''' Drops the instance that a class's GetSingleton keeps (its Shared _thisInstance), so that the
    ''' next GetSingleton loads again from the folder a test made.
    ''' </summary>
    Public Sub ResetSingleton(singletonType As Type)
        singletonType.GetField("_thisInstance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub
End Module
