' Builds and holds the description of one simulator aircraft entry read from an INI-style
' configuration section, and works out its repaint codes and whether it counts as AI traffic. The
' reading constructor pulls each key through the IniFile object, then picks one of two branches on
' the trimmed, lower-cased manufacturer. One branch splits the title into codes for a
' default_repaint_information. The other branch scans the aircraft folder's subdirectories. Most
' setters call OnPropertyChanged, so notifications fire even while the constructor is filling the
' object in.
Namespace FltSim
    Public Class fs_aircraft_information
        Inherits PropertyChange
        Implements ICloneable

        ''' <summary>
        ''' Each string field starts as String.Empty, so a getter returns Nothing only if a caller
        ''' assigns it. The reading constructor replaces these fields with whatever GetString
        ''' returns, and passes String.Empty as the fallback.
        ''' </summary>
        Private _title As String = String.Empty
        Private _sim As String = String.Empty
        Private _ui_manufacturer As String = String.Empty
        Private _ui_type As String = String.Empty
        Private _ui_variation As String = String.Empty
        Private _atc_parking_types As String = String.Empty
        Private _atc_parking_codes As String = String.Empty
        Private _atc_airline As String = String.Empty
        Private _texture_dir As String = String.Empty
        Private _base_dir As String = String.Empty
        Private _cfgFile As String = String.Empty
        ''' <summary>
        ''' Holds the section index passed to the reading constructor. It stays 0 for objects built
        ''' with the empty constructor.
        ''' </summary>
        Private _simSection As Integer


        ''' <summary>
        ''' Starts True, and the reading constructor overwrites it in both of its branches.
        ''' </summary>
        Private _isAI As Boolean = True
        Private _isUTL As Boolean = False


        ''' <summary>
        ''' Starts as an instance with three empty codes and is replaced only in the constructor's
        ''' UTL branch, so other entries keep the empty codes.
        ''' </summary>
        Private _repaintInfo As New default_repaint_information

        ''' <summary>
        ''' Unlike the other setters, this one raises no property-change notification.
        ''' </summary>
        Public Property isUTL As Boolean
            Get
                Return Me._isUTL
            End Get
            Set(value As Boolean)
                Me._isUTL = value
            End Set
        End Property


        Public Property title As String
            Get
                Return Me._title
            End Get
            Set(value As String)
                Me._title = value
                Me.OnPropertyChanged("title")
            End Set
        End Property

        Public Property sim As String
            Get
                Return Me._sim
            End Get
            Set(value As String)
                Me._sim = value
                Me.OnPropertyChanged("sim")
            End Set
        End Property

        Public Property ui_manufacturer As String
            Get
                Return Me._ui_manufacturer
            End Get
            Set(value As String)
                Me._ui_manufacturer = value
                Me.OnPropertyChanged("ui_manufacturer")
            End Set
        End Property

        Public Property ui_type As String
            Get
                Return Me._ui_type
            End Get
            Set(value As String)
                Me._ui_type = value
                Me.OnPropertyChanged("ui_type")
            End Set
        End Property

        Public Property ui_variation As String
            Get
                Return Me._ui_variation
            End Get
            Set(value As String)
                Me._ui_variation = value
                Me.OnPropertyChanged("ui_variation")
            End Set
        End Property

        Public Property atc_parking_types As String
            Get
                Return Me._atc_parking_types
            End Get
            Set(value As String)
                Me._atc_parking_types = value
                Me.OnPropertyChanged("atc_parking_types")
            End Set
        End Property

        Public Property atc_parking_codes As String
            Get
                Return Me._atc_parking_codes
            End Get
            Set(value As String)
                Me._atc_parking_codes = value
                Me.OnPropertyChanged("atc_parking_codes")
            End Set
        End Property

        Public Property atc_airline As String
            Get
                Return Me._atc_airline
            End Get
            Set(value As String)
                Me._atc_airline = value
                Me.OnPropertyChanged("atc_airline")
            End Set
        End Property

        Public Property texture_dir As String
            Get
                Return Me._texture_dir
            End Get
            Set(value As String)
                Me._texture_dir = value
                Me.OnPropertyChanged("texture_dir")
            End Set
        End Property

        Public Property base_dir As String
            Get
                Return Me._base_dir
            End Get
            Set(value As String)
                Me._base_dir = value
                Me.OnPropertyChanged("base_dir")
            End Set
        End Property

        Public Property cfgFile As String
            Get
                Return Me._cfgFile
            End Get
            Set(value As String)
                Me._cfgFile = value
                Me.OnPropertyChanged("cfgFile")
            End Set
        End Property

        Public Property simSection As Integer
            Get
                Return Me._simSection
            End Get
            Set(value As Integer)
                Me._simSection = value
                Me.OnPropertyChanged("simSection")
            End Set
        End Property

        Public Property isAI As Boolean
            Get
                Return Me._isAI
            End Get
            Set(value As Boolean)
                Me._isAI = value
                Me.OnPropertyChanged("isAI")
            End Set
        End Property

        Public Property repaintInfo As default_repaint_information
            Get
                Return Me._repaintInfo
            End Get
            Set(value As default_repaint_information)
                Me._repaintInfo = value
                Me.OnPropertyChanged("repaintInfo")
            End Set
        End Property

        ''' <summary>
        ''' Builds the copy through the public setters, so each assignment calls OnPropertyChanged
        ''' on the new object. Only the twelve configuration values from title through simSection
        ''' are copied. isAI, isUTL and repaintInfo keep the new instance's defaults (True, False
        ''' and an empty repaint object).
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim acft As New fs_aircraft_information
            With acft
                .title = Me.title
                .sim = Me.sim
                .ui_manufacturer = Me.ui_manufacturer
                .ui_type = Me.ui_type
                .ui_variation = Me.ui_variation
                .atc_parking_types = Me.atc_parking_types
                .atc_parking_codes = Me.atc_parking_codes
                .atc_airline = Me.atc_airline
                .texture_dir = Me.texture_dir
                .base_dir = Me.base_dir
                .cfgFile = Me.cfgFile
                .simSection = Me.simSection
            End With
            Return acft
        End Function

        Sub New()

        End Sub


        ''' <summary>
        ''' Reads one section of an already opened IniFile. Callers must pass the section name, its
        ''' index and the path of the file it came from. The path feeds cfgFile and base_dir, and in
        ''' the non-UTL branch it also drives a directory scan.
        ''' </summary>
        Sub New(ByRef objIniFile As IniFile, ByVal sectionName As String, ByVal section As Integer, ByVal fileName As String)
            simSection = section
            cfgFile = fileName

            ' Each GetString call asks for a key in sectionName and supplies String.Empty as the
            ' value to fall back on.
            title = objIniFile.GetString(sectionName, "title", String.Empty)
            sim = objIniFile.GetString(sectionName, "sim", String.Empty)
            ui_manufacturer = objIniFile.GetString(sectionName, "ui_manufacturer", String.Empty)
            ui_type = objIniFile.GetString(sectionName, "ui_type", String.Empty)
            ui_variation = objIniFile.GetString(sectionName, "ui_variation", String.Empty)
            atc_parking_types = objIniFile.GetString(sectionName, "atc_parking_types", String.Empty)
            atc_parking_codes = objIniFile.GetString(sectionName, "atc_parking_codes", String.Empty)
            atc_airline = objIniFile.GetString(sectionName, "atc_airline", String.Empty)
            ' The texture directory comes from the key "texture", not from a key matching the
            ' property name.
            texture_dir = objIniFile.GetString(sectionName, "texture", String.Empty)
            ' Keeps only the folder part of the path. For example, C:\sim\aircraft\x\aircraft.cfg
            ' gives C:\sim\aircraft\x.
            base_dir = IO.Path.GetDirectoryName(fileName)

            ' The comparison trims and lower-cases the manufacturer first, so case and outer
            ' spaces don't change which branch runs.
            If Me.ui_manufacturer.Trim.ToLower = "ultimate traffic live" Then
                Dim cCode As String = Me.sim.Trim
                Dim oCode As String = String.Empty
                Dim eCode As String = String.Empty
                ' The title is split on dots, and the second and third segments are used after
                ' trimming. For example, a title "A. B .C" gives segments "A", " B ", "C". eCode
                ' receives the trimmed sim value, cCode receives "B" and oCode receives "C".
                Dim rp_airline() As String = Me.title.Split("."c)
                If rp_airline.Count >= 3 Then
                    oCode = rp_airline(1).Trim
                    eCode = rp_airline(2).Trim
                    Me.repaintInfo = New default_repaint_information With {.eCode = cCode, .cCode = oCode, .oCode = eCode}
                Else
                    ' With fewer than three dot segments, only eCode is filled, and it gets the
                    ' sim value untrimmed. The other two codes stay empty.
                    Me.repaintInfo = New default_repaint_information With {.eCode = Me.sim, .cCode = String.Empty, .oCode = String.Empty}
                End If
                Me.isAI = True
                Me.isUTL = True
            Else
                Dim dirPath As String = IO.Path.GetDirectoryName(fileName)
                ' The aircraft is marked as AI when its folder has no subdirectory whose name
                ' contains "panel".
                Me.isAI = Not aircraftDirectoryIncludesPanel(dirPath)
            End If
        End Sub

        ''' <summary>
        ''' Checks only the immediate subdirectories of dirPath and returns True at the first name
        ''' containing "panel" anywhere. A subfolder named "Panel.Boeing" matches, and so does
        ''' "mypanels". DirectoryInfo.GetDirectories throws if dirPath does not exist, and nothing
        ''' here catches that.
        ''' </summary>
        Private Function aircraftDirectoryIncludesPanel(ByVal dirPath As String) As Boolean
            Dim dirInfo As IO.DirectoryInfo = New IO.DirectoryInfo(dirPath)
            Dim dirList As List(Of IO.DirectoryInfo) = dirInfo.GetDirectories.ToList
            For Each di As IO.DirectoryInfo In dirList
                ' InStr returns a 1-based position, or 0 when the text is absent. The name is
                ' lower-cased and the comparison is also text-mode, so the match ignores case.
                If InStr(di.Name.Trim.ToLower, "panel", CompareMethod.Text) > 0 Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class


    ''' <summary>
    ''' A plain holder for three repaint code strings, each defaulting to String.Empty. Its setters
    ''' raise no change notifications, so bound views are not told when a code is edited in place.
    ''' </summary>
    Public Class default_repaint_information
        Private _eCode As String = String.Empty
        Private _cCode As String = String.Empty
        Private _oCode As String = String.Empty

        Property eCode As String
            Get
                Return Me._eCode
            End Get
            Set(value As String)
                Me._eCode = value
            End Set
        End Property

        Property cCode As String
            Get
                Return Me._cCode
            End Get
            Set(value As String)
                Me._cCode = value
            End Set
        End Property

        Property oCode As String
            Get
                Return Me._oCode
            End Get
            Set(value As String)
                Me._oCode = value
            End Set
        End Property

    End Class

End Namespace
