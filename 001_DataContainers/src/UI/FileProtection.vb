Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

Namespace UI
    ''' <summary>
    ''' Encrypts a file into another file with DES, and hands back a reader that decrypts such a
    ''' file as it is read; the file then defines serializable settings objects that raise change
    ''' notifications through the PropertyChange base. EncryptToFile and DecryptFromFile only
    ''' forward to private workers. Both workers build their key and IV from the encPW field through
    ''' convertBytes, so a file can be read back only while that field and that derivation stay the
    ''' same. The settings classes hold a simulator installation's details, label colours, a
    ''' labelled time value and a set of boolean label options, each with setters that announce
    ''' their own property name.
    ''' </summary>
    Public Class FileProtection
        Dim myPW As String = String.Empty
        ''' <summary>
        ''' Source of both the key and the IV. convertBytes needs at least 8 ASCII characters here,
        ''' and DES needs exactly 8, because the derived string is used whole as the 8-byte key and
        ''' as the 8-byte IV. Changing this value makes files encrypted earlier unreadable.
        ''' </summary>
        Dim encPW As String = "CHANGEME"

        Public Sub New()

        End Sub

        Public Sub EncryptToFile(ByVal inFile As String, ByVal encFile As String)
            EncryptFile(inFile, encFile)
        End Sub

        Public Function DecryptFromFile(ByVal encFile As String) As StreamReader
            Return DecryptFile(encFile)
        End Function

        ''' <summary>
        ''' Takes the ASCII bytes of encPW and lowers each of the first 8 by its 1-based position,
        ''' the first by 1 and the eighth by 8, then turns the bytes back into a string. A shorter
        ''' encPW throws IndexOutOfRangeException. A byte smaller than its position makes the
        ''' checked conversion back to Byte throw OverflowException.
        ''' </summary>
        Private Function convertBytes(ByVal inString) As String
            Dim bytes As Byte() = ASCIIEncoding.ASCII.GetBytes(encPW)
            For i As Integer = 1 To 8
                bytes(i - 1) = bytes(i - 1) - i
            Next
            Return ASCIIEncoding.ASCII.GetString(bytes)
        End Function

        ''' <summary>
        ''' Reads the whole input file into memory and writes it through a DES encryptor into the
        ''' output file. FileMode.Create makes a new output file or truncates an existing one, so a
        ''' failure partway can leave a partial output file behind.
        ''' </summary>
        Private Sub EncryptFile(ByVal sInputFilename As String, ByVal sOutputFilename As String)
            Using fsInput As New FileStream(sInputFilename, FileMode.Open, FileAccess.Read), _
                  fsEncrypted As New FileStream(sOutputFilename, FileMode.Create, FileAccess.Write)

            Dim DES As New DESCryptoServiceProvider
            ' Key and IV come from the same derivation; DecryptFile must repeat it exactly, or
            ' reading fails or yields garbage.
            DES.Key = ASCIIEncoding.ASCII.GetBytes(convertBytes(encPW))
            DES.IV = ASCIIEncoding.ASCII.GetBytes(convertBytes(encPW))

            Dim desencrypt As ICryptoTransform = DES.CreateEncryptor()
            Dim cryptostream As New CryptoStream(fsEncrypted, desencrypt, CryptoStreamMode.Write)
            ' VB array bounds are inclusive, hence Length - 1. An empty input gives a zero-length
            ' array, whose encryption is still one 8-byte padding block.
            Dim bytearrayinput(fsInput.Length - 1) As Byte
            fsInput.Read(bytearrayinput, 0, bytearrayinput.Length)
            cryptostream.Write(bytearrayinput, 0, bytearrayinput.Length)
            ' Closing the CryptoStream flushes the final padded block; without it the last bytes
            ' never reach the output file. Closing it also closes fsEncrypted, which the Using
            ' block then disposes a second time without effect.
            cryptostream.Close()
            fsInput.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Opens the encrypted file and returns a StreamReader over a decrypting CryptoStream, so
        ''' the content is decrypted lazily while the caller reads. The caller owns the reader and
        ''' must dispose it to release the file handle. A wrong key or a truncated file shows up as
        ''' a CryptographicException during reading, not when this method returns.
        ''' </summary>
        Private Function DecryptFile(ByVal sInputFilename As String) As StreamReader
            Dim fsread As New FileStream(sInputFilename, FileMode.Open, FileAccess.Read)
            Dim DES As New DESCryptoServiceProvider
            DES.Key = ASCIIEncoding.ASCII.GetBytes(convertBytes(encPW))
            DES.IV = ASCIIEncoding.ASCII.GetBytes(convertBytes(encPW))
            Dim desdecrypt As ICryptoTransform = DES.CreateDecryptor()
            Dim cryptostreamDecr As New CryptoStream(fsread, desdecrypt, CryptoStreamMode.Read)
            Dim sreader As New StreamReader(cryptostreamDecr)
            Return sreader
        End Function
    End Class

    ''' <summary>
    ''' Describes one flight simulator installation. It counts as available only when all three of
    ''' its paths are filled in. Clone and Equals both cover every stored field.
    ''' </summary>
    <Serializable()>
    Public Class fltsimulator_info
        Inherits DataContainers.PropertyChange
        Implements ICloneable

        Private _desc As String = "none"
        Public Property desc As String
            Get
                Return _desc
            End Get
            Set(ByVal value As String)
                _desc = value
                ' Each setter raises a notification named exactly as its property, so bindings
                ' refresh only if these strings keep matching the property names.
                OnPropertyChanged("desc")
            End Set
        End Property

        Private _fsType As fltsim_type = fltsim_type.none
        Public Property fsType As fltsim_type
            Get
                Return _fsType
            End Get
            Set(ByVal value As fltsim_type)
                _fsType = value
                OnPropertyChanged("fsType")
            End Set
        End Property

        Private _path As String = String.Empty
        Public Property path As String
            Get
                Return _path
            End Get
            Set(ByVal value As String)
                _path = value
                OnPropertyChanged("path")
                ' available is computed from path, cfgPath and objPath, so each of their setters
                ' also announces it, letting bound views re-read the flag.
                OnPropertyChanged("available")
            End Set
        End Property

        Private _cfgPath As String = String.Empty
        Public Property cfgPath As String
            Get
                Return _cfgPath
            End Get
            Set(ByVal value As String)
                _cfgPath = value
                OnPropertyChanged("cfgPath")
                OnPropertyChanged("available")
            End Set
        End Property

        Private _objPath As String = String.Empty
        Public Property objPath As String
            Get
                Return _objPath
            End Get
            Set(ByVal value As String)
                _objPath = value
                OnPropertyChanged("objPath")
                OnPropertyChanged("available")
            End Set
        End Property

        Private _available As Boolean = False
        Public ReadOnly Property available As Boolean
            Get
                ' An empty string in any of the three paths makes this False. The paths are only
                ' compared with the empty string and are never checked on disk.
                If path <> String.Empty AndAlso cfgPath <> String.Empty AndAlso objPath <> String.Empty Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Private _numAircraft As Integer = 0
        Public Property numAircraft As Integer
            Get
                Return _numAircraft
            End Get
            Set(ByVal value As Integer)
                _numAircraft = value
                OnPropertyChanged("numAircraft")
            End Set
        End Property

        ''' <summary>
        ''' Any fsType not listed, including none, falls through to the FSX SE label.
        ''' </summary>
        Public ReadOnly Property shortName As String
            Get
                Select Case fsType
                    Case fltsim_type.fsx
                        Return "FSX"
                    Case fltsim_type.prepar3d2
                        Return "Prepar3D v2"
                    Case fltsim_type.prepar3d3
                        Return "Prepar3D v3"
                    Case fltsim_type.prepar3d4
                        Return "Prepar3D v4"
                End Select
                Return "FSX SE"
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Assigns through the properties, so change notifications are raised while the object is
        ''' being constructed.
        ''' </summary>
        Public Sub New(ByVal d As String, ByVal fs As fltsim_type)
            desc = d
            fsType = fs
        End Sub

        ''' <summary>
        ''' Builds a new instance through the setters, so the copy raises its own notifications.
        ''' available is not copied because it is derived from the three paths.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim flt As New fltsimulator_info
            flt.desc = desc
            flt.fsType = fsType
            flt.path = path
            flt.cfgPath = cfgPath
            flt.objPath = objPath
            flt.numAircraft = numAircraft

            Return flt
        End Function

        Public Overrides Function ToString() As String
            ' Trims desc, so a padded description displays without surrounding spaces.
            Return desc.Trim
        End Function

        ''' <summary>
        ''' The exact runtime types must match, so an instance of a subclass never equals a base
        ''' instance. All six stored fields are compared, plus the derived available flag.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            ' check null
            If obj Is Nothing Then Return False
            ' check type
            If Me.GetType() IsNot obj.GetType Then Return False
            Dim p As fltsimulator_info = DirectCast(obj, fltsimulator_info)
            ' check each element
            If p.desc <> desc Then Return False
            If p.fsType <> fsType Then Return False
            If p.path <> path Then Return False
            If p.cfgPath <> cfgPath Then Return False
            If p.objPath <> objPath Then Return False
            If p.available <> available Then Return False
            If p.numAircraft <> numAircraft Then Return False

            ' must be a match
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Pairs an internal name and a display name with two WPF colours. ToString returns name, which
    ''' list controls show when no template is set.
    ''' </summary>
    <Serializable()>
    Public Class label_color_information
        Inherits DataContainers.PropertyChange

        Private _internalName As String = String.Empty
        Private _name As String = String.Empty
        Private _color As System.Windows.Media.Color
        Private _display_color As System.Windows.Media.Color

        Public Property internalName As String
            Get
                Return _internalName
            End Get
            Set(ByVal value As String)
                _internalName = value
                OnPropertyChanged("internalName")
            End Set
        End Property

        Public Property name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
                OnPropertyChanged("name")
            End Set
        End Property

        Public Property color As System.Windows.Media.Color
            Get
                Return _color
            End Get
            Set(ByVal value As System.Windows.Media.Color)
                _color = value
                OnPropertyChanged("color")
            End Set
        End Property

        Public Property display_color As System.Windows.Media.Color
            Get
                Return _display_color
            End Get
            Set(ByVal value As System.Windows.Media.Color)
                _display_color = value
                OnPropertyChanged("display_color")
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return name
        End Function
    End Class

    <Serializable()>
    Public Class label_time_information
        Inherits DataContainers.PropertyChange

        ''' <summary>
        ''' val starts at 1 rather than 0; desc starts empty.
        ''' </summary>
        Private _val As Integer = 1
        Private _desc As String = String.Empty

        Public Property val As Integer
            Get
                Return _val
            End Get
            Set(ByVal value As Integer)
                _val = value
                OnPropertyChanged("val")
            End Set
        End Property

        Public Property desc As String
            Get
                Return _desc
            End Get
            Set(ByVal value As String)
                _desc = value
                OnPropertyChanged("desc")
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Twelve boolean label options. fltnum, plan and acft_ai start True and all the others start
    ''' False, so a new instance already has those three selected.
    ''' </summary>
    <Serializable()>
    Public Class label_selection_information
        Inherits DataContainers.PropertyChange
        Implements ICloneable

        Private _manufacturer As Boolean = False
        Public Property manufacturer As Boolean
            Get
                Return _manufacturer
            End Get
            Set(ByVal value As Boolean)
                _manufacturer = value
                OnPropertyChanged("manufacturer")
            End Set
        End Property

        Private _model As Boolean = False
        Public Property model As Boolean
            Get
                Return _model
            End Get
            Set(ByVal value As Boolean)
                _model = value
                OnPropertyChanged("model")
            End Set
        End Property

        Private _tail As Boolean = False
        Public Property tail As Boolean
            Get
                Return _tail
            End Get
            Set(ByVal value As Boolean)
                _tail = value
                OnPropertyChanged("tail")
            End Set
        End Property

        Private _distance As Boolean = False
        Public Property distance As Boolean
            Get
                Return _distance
            End Get
            Set(ByVal value As Boolean)
                _distance = value
                OnPropertyChanged("distance")
            End Set
        End Property

        Private _altitude As Boolean = False
        Public Property altitude As Boolean
            Get
                Return _altitude
            End Get
            Set(ByVal value As Boolean)
                _altitude = value
                OnPropertyChanged("altitude")
            End Set
        End Property

        Private _airspeed As Boolean = False
        Public Property airspeed As Boolean
            Get
                Return _airspeed
            End Get
            Set(ByVal value As Boolean)
                _airspeed = value
                OnPropertyChanged("airspeed")
            End Set
        End Property

        Private _heading As Boolean = False
        Public Property heading As Boolean
            Get
                Return _heading
            End Get
            Set(ByVal value As Boolean)
                _heading = value
                OnPropertyChanged("heading")
            End Set
        End Property

        Private _callsign As Boolean = False
        Public Property callsign As Boolean
            Get
                Return _callsign
            End Get
            Set(ByVal value As Boolean)
                _callsign = value
                OnPropertyChanged("callsign")
            End Set
        End Property

        Private _fltnum As Boolean = True
        Public Property fltnum As Boolean
            Get
                Return _fltnum
            End Get
            Set(ByVal value As Boolean)
                _fltnum = value
                OnPropertyChanged("fltnum")
            End Set
        End Property

        Private _plan As Boolean = True
        Public Property plan As Boolean
            Get
                Return _plan
            End Get
            Set(ByVal value As Boolean)
                _plan = value
                OnPropertyChanged("plan")
            End Set
        End Property

        Private _acft_ai As Boolean = True
        Public Property acft_ai As Boolean
            Get
                Return _acft_ai
            End Get
            Set(ByVal value As Boolean)
                _acft_ai = value
                OnPropertyChanged("acft_ai")
            End Set
        End Property

        Private _acft_user As Boolean = False
        Public Property acft_user As Boolean
            Get
                Return _acft_user
            End Get
            Set(ByVal value As Boolean)
                _acft_user = value
                OnPropertyChanged("acft_user")
            End Set
        End Property

        ''' <summary>
        ''' Copies every flag through its setter. A flag added later must be added here too, or
        ''' clones fall back to that flag's default.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim flt As New label_selection_information
            flt.manufacturer = manufacturer
            flt.model = model
            flt.tail = tail
            flt.distance = distance
            flt.altitude = altitude
            flt.airspeed = airspeed
            flt.heading = heading
            flt.callsign = callsign
            flt.fltnum = fltnum
            flt.plan = plan
            flt.acft_ai = acft_ai
            flt.acft_user = acft_user

            Return flt
        End Function

    End Class


End Namespace
