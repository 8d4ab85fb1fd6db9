' Holds repaint selection data for serialization and binding: repaints_information owns a list of
' repaint_fleet entries, and each fleet owns a list of repaint_visual entries identified by title.
' Every setter in the first three classes stores the value and then calls the inherited
' OnPropertyChanged with its own property name. Replacing a value or a whole list therefore
' notifies listeners, while adding to or removing from a list in place does not. Members marked
' XmlIgnore are skipped by XmlSerializer and come back with their initializer values after
' loading. generic_repaint is a separate plain holder with no change notification.
Imports System.Xml.Serialization

Namespace FltSim
<Serializable()> Public Class repaints_information : Inherits PropertyChange
    ''' <summary>
    ''' Starts as an empty list so a new object can be filled at once; assigning through the
    ''' property replaces the list wholesale and raises the change notice.
    ''' </summary>
    Private _repaints As List(Of repaint_fleet) = New List(Of repaint_fleet)
    Public Property repaints() As List(Of repaint_fleet)
        Get
            Return Me._repaints
        End Get
        Set(ByVal value As List(Of repaint_fleet))
            Me._repaints = value
            Me.OnPropertyChanged("repaints")
        End Set
    End Property
End Class

<Serializable()> Public Class repaint_fleet : Inherits PropertyChange : Implements ICloneable
    Private _equip As String = String.Empty
    Private _car As String = String.Empty
    Private _oper As String = String.Empty
    Private _vis As List(Of repaint_visual) = New List(Of repaint_visual)

    ''' <summary>
    ''' These four runtime members are never serialized, and Clone does not copy them, so both a
    ''' loaded object and a clone start with empty lists, zero and an empty string here.
    ''' </summary>
    <XmlIgnore> Public Property onceList As List(Of String) = New List(Of String)
    <XmlIgnore> Public Property repaintBucket As List(Of String) = New List(Of String)
    <XmlIgnore> Public Property curindex As Integer
    <XmlIgnore> Public Property sortString As String = String.Empty

    Public Property equip() As String
        Get
            Return Me._equip
        End Get
        Set(ByVal value As String)
            Me._equip = value
            Me.OnPropertyChanged("equip")
        End Set
    End Property
    Public Property car() As String
        Get
            Return Me._car
        End Get
        Set(ByVal value As String)
            Me._car = value
            Me.OnPropertyChanged("car")
        End Set
    End Property
    Public Property oper() As String
        Get
            Return Me._oper
        End Get
        Set(ByVal value As String)
            Me._oper = value
            Me.OnPropertyChanged("oper")
        End Set
    End Property
    Public Property vis() As List(Of repaint_visual)
        Get
            Return Me._vis
        End Get
        Set(ByVal value As List(Of repaint_visual))
            Me._vis = value
            Me.OnPropertyChanged("vis")
        End Set
    End Property

    ''' <summary>
    ''' Deep copy of the serialized state: the strings are copied and each repaint_visual is cloned
    ''' into the new object's own vis list, so editing the copy's visuals leaves the original
    ''' untouched. The assignments go through the setters, so the copy raises change notices while
    ''' it is filled.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim tr As New repaint_fleet
        tr.equip = Me.equip
        tr.car = Me.car
        tr.oper = Me.oper
        For Each item In Me.vis
            tr.vis.Add(CType(item.Clone, repaint_visual))
        Next
        Return tr
    End Function
End Class

<Serializable()> Public Class repaint_visual : Inherits PropertyChange : Implements ICloneable
    Private _title As String = String.Empty
    ''' <summary>
    ''' These defaults apply to the parameterless constructor; the title constructor keeps val at
    ''' 100 but sets pctTotal to 100 instead of 0.
    ''' </summary>
    Private _val As Integer = 100
    Private _useOnce As Boolean = False
    Private _pctTotal As Double = 0
    ''' <summary>
    ''' isAI starts True and inSim starts at fltsim_type.none. Both, like the ui_ fields below, are
    ''' XmlIgnore and so return to these defaults after a save-and-load round trip.
    ''' </summary>
    Private _isAI As Boolean = True
    Private _inSim As fltsim_type = fltsim_type.none
    Private _ui_manufacturer As String = String.Empty
    Private _ui_type As String = String.Empty
    Private _ui_variation As String = String.Empty

    Public Property title() As String
        Get
            Return Me._title
        End Get
        Set(ByVal value As String)
            Me._title = value
            Me.OnPropertyChanged("title")
        End Set
    End Property
    Public Property val() As Integer
        Get
            Return Me._val
        End Get
        Set(ByVal value As Integer)
            Me._val = value
            Me.OnPropertyChanged("val")
        End Set
    End Property
    Public Property useOnce() As Boolean
        Get
            Return Me._useOnce
        End Get
        Set(ByVal value As Boolean)
            Me._useOnce = value
            Me.OnPropertyChanged("useOnce")
        End Set
    End Property
    <XmlIgnore()> Public Property pctTotal() As Double
        Get
            Return Me._pctTotal
        End Get
        Set(ByVal value As Double)
            Me._pctTotal = value
            Me.OnPropertyChanged("pctTotal")
        End Set
    End Property
    <XmlIgnore()> Public Property isAI() As Boolean
        Get
            Return Me._isAI
        End Get
        Set(ByVal value As Boolean)
            Me._isAI = value
            Me.OnPropertyChanged("isAI")
        End Set
    End Property
    <XmlIgnore()> Public Property inSim() As fltsim_type
        Get
            Return Me._inSim
        End Get
        Set(ByVal value As fltsim_type)
            Me._inSim = value
            Me.OnPropertyChanged("inSim")
        End Set
    End Property
    <XmlIgnore()> Public Property ui_manufacturer() As String
        Get
            Return Me._ui_manufacturer
        End Get
        Set(ByVal value As String)
            Me._ui_manufacturer = value
            Me.OnPropertyChanged("ui_manufacturer")
        End Set
    End Property
    <XmlIgnore()> Public Property ui_type() As String
        Get
            Return Me._ui_type
        End Get
        Set(ByVal value As String)
            Me._ui_type = value
            Me.OnPropertyChanged("ui_type")
        End Set
    End Property
    <XmlIgnore()> Public Property ui_variation() As String
        Get
            Return Me._ui_variation
        End Get
        Set(ByVal value As String)
            Me._ui_variation = value
            Me.OnPropertyChanged("ui_variation")
        End Set
    End Property

    Sub New()
    End Sub
    ''' <summary>
    ''' Assigns through the property setters, so each value raises a change notice; for example
    ''' New("X") yields val 100, useOnce False and pctTotal 100, while New() leaves pctTotal at 0.
    ''' </summary>
    Sub New(ByVal aircraftTitle As String)
        title = aircraftTitle
        val = 100
        useOnce = False
        pctTotal = 100
    End Sub

    ''' <summary>
    ''' Copies all nine fields, including the XmlIgnore ones that serialization drops, so a clone
    ''' keeps runtime values such as isAI and inSim.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim tr As New repaint_visual
        tr.title = Me.title
        tr.val = Me.val
        tr.useOnce = Me.useOnce
        tr.pctTotal = Me.pctTotal
        tr.isAI = Me.isAI
        tr.inSim = Me.inSim
        tr.ui_manufacturer = Me.ui_manufacturer
        tr.ui_type = Me.ui_type
        tr.ui_variation = Me.ui_variation
        Return tr
    End Function
End Class

''' <summary>
''' Has no Serializable attribute and no change notification; its three string fields start as
''' Nothing rather than empty, and the two counts start at zero.
''' </summary>
Public Class generic_repaint
    Public Property cCode() As String
        Get
            Return Me._cCode
        End Get
        Set(ByVal value As String)
            Me._cCode = value
        End Set
    End Property
    Private _cCode As String
    Public Property oCode() As String
        Get
            Return Me._oCode
        End Get
        Set(ByVal value As String)
            Me._oCode = value
        End Set
    End Property
    Private _oCode As String
    Public Property eCode() As String
        Get
            Return Me._eCode
        End Get
        Set(ByVal value As String)
            Me._eCode = value
        End Set
    End Property
    Private _eCode As String
    Public Property aCount() As Integer
        Get
            Return Me._aCount
        End Get
        Set(ByVal value As Integer)
            Me._aCount = value
        End Set
    End Property
    Private _aCount As Integer = 0
    Public Property fCount() As Integer
        Get
            Return Me._fCount
        End Get
        Set(ByVal value As Integer)
            Me._fCount = value
        End Set
    End Property
    Private _fCount As Integer = 0
End Class
End Namespace
