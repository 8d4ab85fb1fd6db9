' Stores one scheduled flight connection: integer ids, departure and arrival strings, two times
' and three code strings. An object can keep its initial values or be filled from a
' flight_schedule record. That record's fields are copied one to one, except that nID and pID are
' set to -1.
Imports AviationMath.Navigation
Imports AviationMath.Atmosphere
Imports System.Math
Imports AviationMath
Imports DataContainers.transport

Namespace simulation
    Public Class Connection_Information
        '_fID Integer Property
        Private _fID As Integer = -1
        ''' <summary>
        ''' -1 is the starting value here and for nID, pID, dTime and aTime. An object made with the
        ''' parameterless constructor therefore reports -1 for each of them.
        ''' </summary>
        Public Property fID() As Integer
            Get
                Return _fID
            End Get
            Set(ByVal value As Integer)
                _fID = value
            End Set
        End Property


        '_nID Integer Property
        Private _nID As Integer = -1
        Public Property nID() As Integer
            Get
                Return _nID
            End Get
            Set(ByVal value As Integer)
                _nID = value
            End Set
        End Property

        '_pID Integer Property
        Private _pID As Integer = -1
        Public Property pID() As Integer
            Get
                Return _pID
            End Get
            Set(ByVal value As Integer)
                _pID = value
            End Set
        End Property

        '_dApt String Property
        Private _dApt As String = String.Empty
        ''' <summary>
        ''' Starts as an empty string rather than Nothing, as do aApt and the three code fields.
        ''' String methods can therefore be called on them right after construction.
        ''' </summary>
        Public Property dApt() As String
            Get
                Return _dApt
            End Get
            Set(ByVal value As String)
                _dApt = value
            End Set
        End Property

        '_aApt String Property
        Private _aApt As String = String.Empty
        Public Property aApt() As String
            Get
                Return _aApt
            End Get
            Set(ByVal value As String)
                _aApt = value
            End Set
        End Property


        '_dTime Integer Property
        Private _dTime As Integer = -1
        Public Property dTime() As Integer
            Get
                Return _dTime
            End Get
            Set(ByVal value As Integer)
                _dTime = value
            End Set
        End Property

        '_aTime Integer Property
        Private _aTime As Integer = -1
        Public Property aTime() As Integer
            Get
                Return _aTime
            End Get
            Set(ByVal value As Integer)
                _aTime = value
            End Set
        End Property


        '_cCode String Property
        Private _cCode As String = String.Empty
        Public Property cCode() As String
            Get
                Return _cCode
            End Get
            Set(ByVal value As String)
                _cCode = value
            End Set
        End Property


        '_oCode String Property
        Private _oCode As String = String.Empty
        Public Property oCode() As String
            Get
                Return _oCode
            End Get
            Set(ByVal value As String)
                _oCode = value
            End Set
        End Property


        '_eCode String Property
        Private _eCode As String = String.Empty
        Public Property eCode() As String
            Get
                Return _eCode
            End Get
            Set(ByVal value As String)
                _eCode = value
            End Set
        End Property


        ''' <summary>
        ''' Leaves every property at its initial value: -1 for the integers and an empty string for
        ''' the strings.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' flt is passed ByRef but only read; nothing is written back to the caller's variable.
        ''' </summary>
        Public Sub New(ByRef flt As DataContainers.fltinfo.flight_schedule)
            fID = flt.idx
            ' These are reset to -1 even though they already start at -1, so the flight record
            ' never supplies them. They stay -1 until a caller assigns them afterwards.
            nID = -1
            pID = -1
            dApt = flt.dep
            aApt = flt.arr
            ' The times come straight from dZulu and aZulu; their unit and range are whatever
            ' flight_schedule holds.
            dTime = flt.dZulu
            aTime = flt.aZulu

            cCode = flt.cCode
            oCode = flt.oCode
            eCode = flt.eCode
        End Sub

     End Class
End Namespace
