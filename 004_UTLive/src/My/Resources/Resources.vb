Namespace My.Resources
    ''' <summary>
    ''' The program's resources: the map's hand cursors (blank placeholder cursor files, embedded
    ''' from My\Resources).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        ''' <summary>
        ''' Returns the bytes of the embedded grab.cur. Each read opens the resource again and
        ''' returns a new array, so a caller may keep or change the bytes without affecting later
        ''' reads.
        ''' </summary>
        Friend ReadOnly Property grab() As Byte()
            Get
                Return ReadResource("grab.cur")
            End Get
        End Property

        Friend ReadOnly Property grabbing() As Byte()
            Get
                Return ReadResource("grabbing.cur")
            End Get
        End Property

        ''' <summary>
        ''' The name must be the full manifest resource name. The whole stream is copied into
        ''' memory, and the Using block disposes both streams.
        ''' </summary>
        Private Function ReadResource(name As String) As Byte()
            Using s As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream(name),
                  m As New IO.MemoryStream()
                s.CopyTo(m)
                Return m.ToArray()
            End Using
        End Function
    End Module
End Namespace
