' Parses one space-separated weather report string into station, time and sky fields and
' classifies flight conditions as VFR, MVFR, IFR or LIFR. The constructor passes tokens one at a
' time to decode_section, a state machine driven by _curSection that only moves forward: station,
' type, style, time, wind, visibility, runway, present weather, then sky. An optional section that
' does not recognize a token hands it to the next section. Parsing stops once cond is set, and
' set_station_final_condition turns cloud base, station altitude and visibility into the category.
Namespace FltSim
Public Class wx_information
    ''' <summary>
    ''' Station altitude arrives in meters and is stored in feet; visibility is stored in nautical
    ''' miles whether it was given in meters or kilometers.
    ''' </summary>
    Public Const meters_to_feet As Double = 3.28084
    Public Const meters_to_nm As Double = 0.000539957
    Public Const kilometers_to_nm As Double = 0.539957

    Private _icao As String = String.Empty
    Public Property icao() As String
        Get
            Return _icao
        End Get
        Set(ByVal value As String)
            _icao = value
        End Set
    End Property
    ''' <summary>
    ''' alt is always decoded before any cloud base, because the station section is the only one
    ''' tried until decode_station_alt succeeds.
    ''' </summary>
    Private _alt As Integer = Integer.MinValue
    Public Property alt() As Integer
        Get
            Return _alt
        End Get
        Set(ByVal value As Integer)
            _alt = value
        End Set
    End Property
    Private _rType As String = String.Empty
    Public Property rType() As String
        Get
            Return _rType
        End Get
        Set(ByVal value As String)
            _rType = value
        End Set
    End Property

    Private _rStyle As String = String.Empty
    Public Property rStyle() As String
        Get
            Return _rStyle
        End Get
        Set(ByVal value As String)
            _rStyle = value
        End Set
    End Property

    Private _observation_time As String = String.Empty
    Public Property observation_time() As String
        Get
            Return _observation_time
        End Get
        Set(ByVal value As String)
            _observation_time = value
        End Set
    End Property
    ''' <summary>
    ''' Stays at Integer.MaxValue until the end of the constructor records curMinute; an input
    ''' containing NIL returns before that point and keeps this default.
    ''' </summary>
    Private _lastMinute As Integer = Integer.MaxValue
    Public Property lastMinute() As Integer
        Get
            Return Me._lastMinute
        End Get
        Set(ByVal value As Integer)
            Me._lastMinute = value
        End Set
    End Property

    ''' <summary>
    ''' cld_base at Integer.MaxValue and vis at PositiveInfinity mean "not decoded", and
    ''' set_station_final_condition falls back to VFR when either is still at its sentinel.
    ''' </summary>
    Private _cld_base As Integer = Integer.MaxValue
    Public Property cld_base() As Integer
        Get
            Return _cld_base
        End Get
        Set(ByVal value As Integer)
            _cld_base = value
        End Set
    End Property

    Private _vis As Double = Double.PositiveInfinity
    Public Property vis() As Double
        Get
            Return _vis
        End Get
        Set(ByVal value As Double)
            _vis = value
        End Set
    End Property

    Private _cond As String = String.Empty
    Public Property cond() As String
        Get
            Return _cond
        End Get
        Set(ByVal value As String)
            _cond = value
        End Set
    End Property

    ''' <summary>
    ''' The temp section set by decode_sky_condition has no case in decode_section, so any tokens
    ''' after it are ignored.
    ''' </summary>
    Private _curSection As metar_section = metar_section.station_id

    Sub New(ByVal fsData As String, ByVal curMinute As Integer)
        Try
            ' Return here leaves the constructor entirely, skipping the VFR default and lastMinute
            ' assignment below, so such an object keeps an empty cond.
            If InStr(fsData.ToUpper, "NIL ", CompareMethod.Text) > 0 Then Return
            Dim stationData = fsData.Split(" "c).ToList
            For Each item In stationData
                If Me.cond = String.Empty Then
                    Me.decode_section(item)
                End If
            Next
            ' Reached when no layer qualified, for example a report with only FEW or SCT layers;
            ' without a cloud base the result is VFR.
            If Me.cond = String.Empty Then
                ' decode final sky conditions
                Me.set_station_final_condition()
            End If
        Catch ex As Exception
        End Try
        ' A malformed token or a Nothing input throws inside the Try, the exception is discarded,
        ' and this default then makes cond VFR.
        If Me.cond = String.Empty Then Me.cond = "VFR"
        Me.lastMinute = curMinute
    End Sub
    
    ''' <summary>
    ''' Single-token sections (type, style, time, runway, present weather) advance _curSection
    ''' before trying the token, so one that fails is retried by the recursive call and the section
    ''' is used up either way. The wind, visibility and sky sections keep their state while tokens
    ''' match and advance only on the first mismatch.
    ''' </summary>
    Private Sub decode_section(ByVal data As String)
        Select Case Me._curSection
            Case metar_section.station_id
                If Me.decode_station_alt(data) = True Then Me._curSection = metar_section.report_type

            Case metar_section.report_type
                Me._curSection = metar_section.report_style
                If Me.decode_type(data) = False Then Me.decode_section(data)

            Case metar_section.report_style
                Me._curSection = metar_section.datetime
                If Me.decode_style(data) = False Then Me.decode_section(data)

            Case metar_section.datetime
                Me._curSection = metar_section.wind_info
                If Me.decode_datetime(data) = False Then Me.decode_section(data)

            Case metar_section.wind_info
                ' Speed, variable-direction and CAVOK tokens are all accepted here without storing
                ' anything; the first token matching none of them moves the state to visibility
                ' and is tried again there.
                If Me.decode_wind(data) = False Then
                    If Me.decode_wind_minmax(data) = False Then
                        If Me.decode_cavok(data) = False Then
                            Me._curSection = metar_section.vis
                            Me.decode_section(data)
                        End If
                    End If
                End If

            Case metar_section.vis
                If Me.decode_visibility(data) = False Then
                    Me._curSection = metar_section.rvr
                    Me.decode_section(data)
                End If

            Case metar_section.rvr
                Me._curSection = metar_section.pres_cond
                If Me.decode_rvr(data) = False Then Me.decode_section(data)

            Case metar_section.pres_cond
                Me._curSection = metar_section.sky_cond
                If Me.decode_present_condition(data) = False Then Me.decode_section(data)

            Case metar_section.sky_cond
                ' The first layer that decode_sky_condition accepts sets the category at once,
                ' which also ends the constructor's loop.
                If Me.decode_sky_condition(data) = True Then
                    ' decode final sky conditions
                    Me.set_station_final_condition()
                End If
        End Select
    End Sub

    Private Sub set_station_final_condition()
        ' The ceiling is the cloud base minus the station altitude, both in feet.
        If Me.cld_base < Integer.MaxValue AndAlso Me.vis < Double.PositiveInfinity Then
            Dim ceiling = Me.cld_base - Me.alt
            ' Select Case takes the first matching branch, so a boundary value goes to the earlier
            ' band: a ceiling of exactly 1000 falls in 1000 To 3000, and a visibility of exactly 3
            ' in the first block gives MVFR. Example: a base of 2500 at altitude 33 gives a
            ' ceiling of 2467, and a visibility of 5.4 then yields MVFR.
            Select Case ceiling
                Case Is > 3000
                    Select Case Me.vis
                        Case Is >= 5 : Me.cond = "VFR"
                        Case 3 To 5 : Me.cond = "MVFR"
                        Case 1 To 3 : Me.cond = "IFR"
                        Case Else : Me.cond = "LIFR"
                    End Select
                Case 1000 To 3000
                    Select Case Me.vis
                        Case Is >= 3 : Me.cond = "MVFR"
                        Case 1 To 3 : Me.cond = "IFR"
                        Case Else : Me.cond = "LIFR"
                    End Select
                Case 500 To 1000
                    Select Case Me.vis
                        Case Is >= 1 : Me.cond = "IFR"
                        Case Else : Me.cond = "LIFR"
                    End Select
                ' Ceilings under 500 are LIFR regardless of visibility, including negative ones
                ' where the base lies below the station altitude.
                Case Else : Me.cond = "LIFR"
            End Select
        Else
            Me.cond = "VFR"
        End If
    End Sub

    Private Function decode_sky_condition(ByVal data As String) As Boolean
        Try
            ' A token with an ampersand and also a slash moves the parser to the temp section and
            ' returns False, which ends sky decoding.
            If InStr(data.Trim, "&", CompareMethod.Binary) > 0 Then
                If InStr(data.Trim, "/", CompareMethod.Binary) > 0 Then
                    ' special case 
                    Me._curSection = metar_section.temp
                    Return False
                End If
                Dim strArray = data.Split("&"c)
                Dim layerData = strArray(0)
                ' For a digit-led layer, the first digit becomes L and characters 3 to 5 are
                ' multiplied by 100. L under 5 rejects the layer; otherwise characters "025" give
                ' a cld_base of 2500.
                If IsNumeric(Left(layerData, 1)) Then
                    Dim L = Integer.Parse(Left(layerData, 1))
                    Dim CC = layerData.Substring(1, 2).Trim
                    Dim CL = Integer.Parse(layerData.Substring(3, 3)) * 100
                    If L < 5 Then Return False
                    Me.cld_base = CL
                Else
                    ' FEW and SCT layers are rejected; any other code, such as BKN025, sets
                    ' cld_base to 2500. A layer that is too short or not numeric throws and counts
                    ' as not matched.
                    Dim CC = Left(layerData, 3)
                    If CC = "FEW" OrElse CC = "SCT" Then Return False
                    Dim CL = Integer.Parse(layerData.Substring(3, 3)) * 100
                    Me.cld_base = CL
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Only tokens starting with +, - or VC are accepted; anything else is passed on to the sky
    ''' section.
    ''' </summary>
    Private Function decode_present_condition(ByVal data As String) As Boolean
        Try
            Select Case Left(data, 1)
                Case "+" : Return True
                Case "-" : Return True
            End Select
            Select Case Left(data, 2)
                Case "VC" : Return True
            End Select
            Return False
        Catch ex As Exception
        End Try
        Return False
    End Function
    Private Function decode_rvr(ByVal data As String) As Boolean
        Try
            ' Any token containing a slash is taken as the runway entry; nothing from it is
            ' stored.
            If InStr(data.Trim, "/", CompareMethod.Binary) > 0 Then Return True
            Return False
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Needs an ampersand-separated token whose second part starts with B. Because the section
    ''' repeats, a later visibility token overwrites an earlier one.
    ''' </summary>
    Private Function decode_visibility(ByVal data As String) As Boolean
        Try
            Dim strArray = data.Split("&"c)
            If strArray.Count >= 2 Then
                If Left(strArray(1), 1) = "B" Then
                    Dim s = strArray(0)
                    ' With a KM suffix the number is kilometers, so 10KM becomes 5.39957 nm.
                    ' Otherwise direction letters and M are stripped and the rest is read as
                    ' meters, so 9999 becomes about 5.399 nm.
                    If Right(s, 2) = "KM" Then
                        Dim i = Integer.Parse(Replace(s, "KM", String.Empty).Trim)
                        Me.vis = i * kilometers_to_nm
                    Else
                        ' NDV is removed before the single letters; removing N first would leave
                        ' DV behind and make the integer parse fail.
                        s = Replace(s, "NDV", String.Empty)
                        s = Replace(s, "NE", String.Empty)
                        s = Replace(s, "NW", String.Empty)
                        s = Replace(s, "SE", String.Empty)
                        s = Replace(s, "SW", String.Empty)
                        s = Replace(s, "N", String.Empty)
                        s = Replace(s, "S", String.Empty)
                        s = Replace(s, "E", String.Empty)
                        s = Replace(s, "W", String.Empty)
                        s = Replace(s, "M", String.Empty)
                        Dim i = Integer.Parse(s.Trim)
                        Me.vis = i * meters_to_nm
                    End If
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
    Private Function decode_cavok(ByVal data As String) As Boolean
        Try
            If data.Trim.ToUpper = "CAVOK" Then Return True
            Return False
        Catch ex As Exception
        End Try
        Return False
    End Function
    Private Function decode_wind_minmax(ByVal data As String) As Boolean
        Try
            ' A seven-character token with V at index 3 passes only if both three-digit directions
            ' parse; the parsed values are then discarded.
            If data.Trim.Length = 7 Then
                If data.Substring(3, 1) = "V" Then
                    Dim fromDir = Integer.Parse(data.Substring(0, 3))
                    Dim toDir = Integer.Parse(data.Substring(4, 3))
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If

        Catch ex As Exception
        End Try
        Return False
    End Function
    Private Function decode_wind(ByVal data As String) As Boolean
        Try
            ' A speed token is recognized by the unit suffix KT, MPS or KMH on the part before the
            ' first ampersand.
            Dim strArray = data.Split("&"c)
            If strArray.Count >= 2 Then
                Dim s = strArray(0)
                Select Case Right(s, 2)
                    Case "KT" : Return True
                End Select
                Select Case Right(s, 3)
                    Case "MPS" : Return True
                    Case "KMH" : Return True
                End Select
                Return False
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
    Private Function decode_datetime(ByVal data As String) As Boolean
        Try
            ' The section has already moved to wind, so a non-numeric token makes CInt throw, the
            ' catch returns False, and the caller retries the token as wind.
            Dim hr As Integer = 0 : Dim min As Integer = 0
            ' A length of 4 or 5 takes the hour from the first two characters, while 6 or 7 skip
            ' two characters first. For example, "1550" and "121550Z" both give "15:50Z".
            Select Case data.Trim.Length
                Case Is = 4
                    hr = CInt(data.Substring(0, 2))
                    min = CInt(data.Substring(2, 2))
                Case Is = 5
                    hr = CInt(data.Substring(0, 2))
                    min = CInt(data.Substring(2, 2))
                Case Is = 6
                    hr = CInt(data.Substring(2, 2))
                    min = CInt(data.Substring(4, 2))
                Case Is = 7
                    hr = CInt(data.Substring(2, 2))
                    min = CInt(data.Substring(4, 2))
                Case Else
                    Return False
            End Select
            Me.observation_time = String.Concat(hr.ToString("00"), ":", min.ToString("00"), "Z")
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
    Private Function decode_style(ByVal data As String) As Boolean
        Try
            Select Case data.Trim.ToUpper
                Case "AUTO" : Me.rStyle = "auto" : Return True
                Case "COR" : Me.rStyle = "cor" : Return True
                ' On a mismatch rStyle still becomes auto, so a report without a style token reads
                ' as auto.
                Case Else : Me.rStyle = "auto" : Return False
            End Select
        Catch ex As Exception
        End Try
        Return False
    End Function
    Private Function decode_type(ByVal data As String) As Boolean
        Try
            ' Only the first five characters are compared; a mismatch still records metar.
            Select Case Left(data.ToUpper, 5)
                Case Is = "METAR" : Me.rType = "metar" : Return True
                Case Is = "SPECI" : Me.rType = "speci" : Return True
                Case Else : Me.rType = "metar" : Return False
            End Select
        Catch ex As Exception
        End Try
        Return False
    End Function

    Private Function decode_station_alt(ByVal data As String) As Boolean
        Try
            ' The second part loses its A and is converted from meters to feet; for example 10
            ' gives CInt(32.8084) = 33. A token without an ampersand throws on strArray(1), and
            ' the method returns False.
            Dim strArray = data.Split("&"c)
            Me.icao = strArray(0)
            Dim a = Integer.Parse(Replace(strArray(1).ToUpper, "A", String.Empty).Trim)
            Me.alt = CInt(a * meters_to_feet)
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

End Class
End Namespace
