' Lets the user point the app at an existing flight simulator installation and its cfg directory,
' for whichever simulator the control's Tag names. On Loaded, the Tag is parsed into a fltsim_type
' and cached, together with that simulator's description, current object path and expected
' executable name from the view model settings; both button handlers work from these fields. The
' main-folder button shows a WinForms folder dialog owned by the enclosing PrimaryWindow through
' an IWin32Window wrapper. It accepts the folder only if the expected executable is there, then
' sends a new fltsimulator_info through setSimulatorInformation. The cfg-directory button requires
' prepar3d.cfg, stores object and cfg paths, recounts aircraft from the folders the cfg lists and
' rebuilds the available simulators; both buttons end by recolouring the header by availability.
Imports UTLive.Code.UI
Imports UTLive.Views
Imports DataContainers
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Interop

Namespace UserControl
Public Class install_p3d4
    ''' <summary>
    ''' Wraps a raw window handle as a WinForms IWin32Window so the WinForms FolderBrowserDialog can
    ''' be shown modal to the WPF window hosting this control.
    ''' </summary>
    Private Class OldWindow
        Implements System.Windows.Forms.IWin32Window
        Private _handle As IntPtr
        Public Sub New(ByVal handle As IntPtr)
            _handle = handle
        End Sub

        ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return _handle
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Simulator display name used in dialog descriptions and error text; filled in on Loaded from
    ''' the settings entry for _fsType.
    ''' </summary>
    Private _simName As String = String.Empty
    ''' <summary>
    ''' Executable whose presence in a chosen folder is the only test that the folder is the
    ''' simulator's main folder.
    ''' </summary>
    Private _exeName As String = String.Empty
    ''' <summary>
    ''' Stays fsx until Loaded parses the Tag, so any handler running before that treats the control
    ''' as the fsx one.
    ''' </summary>
    Private _fsType As fltsim_type = fltsim_type.fsx
    ''' <summary>
    ''' Starting folder for the cfg-directory dialog: the settings objPath after Loaded, then the
    ''' main folder after a successful main-folder pick.
    ''' </summary>
    Private _currentPath As String = String.Empty

    Private Sub install_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim mainVM As utlive_ViewModel = CType(DataContext, utlive_ViewModel)

        If IsNothing(mainVM) = False Then
            ' Tag must hold a fltsim_type member name such as "p3d4"; Enum.Parse is case-sensitive
            ' here and throws on any other text.
            Dim fsType As fltsim_type = [Enum].Parse(GetType(fltsim_type), CStr(Tag))
            _fsType = fsType

            ' Both Prepar3D versions expect Prepar3d.exe and both FSX editions expect fsx.exe; any
            ' other enum value leaves the three string fields empty.
            Select Case fsType
                Case fltsim_type.fsx
                    _simName = mainVM.ui.settings.fsx_info.desc
                    _currentPath = mainVM.ui.settings.fsx_info.objPath
                    _exeName = "fsx.exe"
                Case fltsim_type.p3d3
                    _simName = mainVM.ui.settings.p3d3_info.desc
                    _currentPath = mainVM.ui.settings.p3d3_info.objPath
                    _exeName = "Prepar3d.exe"
                Case fltsim_type.p3d4
                    _simName = mainVM.ui.settings.p3d4_info.desc
                    _currentPath = mainVM.ui.settings.p3d4_info.objPath
                    _exeName = "Prepar3d.exe"
                Case fltsim_type.fsx_steam
                    _simName = mainVM.ui.settings.steam_info.desc
                    _currentPath = mainVM.ui.settings.steam_info.objPath
                    _exeName = "fsx.exe"
            End Select
            reset_color()
        End If
    End Sub

    ''' <summary>
    ''' Picks the header brush from the settings available flag for _fsType: the light blue theme
    ''' brush when available, light red otherwise. Does nothing when no view model is set.
    ''' </summary>
    Private Sub reset_color()
        Dim mainVM As utlive_ViewModel = CType(DataContext, utlive_ViewModel)

        If IsNothing(mainVM) = False Then
            Dim simAvailable As Boolean = False

            Select Case _fsType
                Case fltsim_type.fsx
                    simAvailable = mainVM.ui.settings.fsx_info.available
                Case fltsim_type.p3d3
                    simAvailable = mainVM.ui.settings.p3d3_info.available
                Case fltsim_type.p3d4
                    simAvailable = mainVM.ui.settings.p3d4_info.available
                Case fltsim_type.fsx_steam
                    simAvailable = mainVM.ui.settings.steam_info.available
            End Select

            If simAvailable = True Then
                txt_Header.Foreground = FindResource("theme.SolidBrush.blue.light")
            Else
                txt_Header.Foreground = FindResource("theme.SolidBrush.red.light")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user choose the simulator's main folder; a folder passes only if it contains
    ''' _exeName, and only then is the view model updated.
    ''' </summary>
    Private Sub btn_PathDialog_Click(sender As Object, e As RoutedEventArgs) Handles btn_MainDirectory.Click
        Dim selectedPath As String = String.Empty
        Dim destinationPath As String = String.Empty
        Dim startIndex As Integer = 0

        Dim mainVM As utlive_ViewModel = CType(DataContext, utlive_ViewModel)

        If IsNothing(mainVM) = False Then

            ' set the parent of the dialog box to the current window
            Dim parentWin As Window = FindAncestor(sender)
            Dim hwnd As IntPtr = (New WindowInteropHelper(parentWin)).Handle

            Dim dialog_selectedPath = New System.Windows.Forms.FolderBrowserDialog
            ' CodeBase is a file URI; taking its directory and reading LocalPath through a Uri
            ' gives a local folder, so the dialog opens beside the running assembly rather than at
            ' _currentPath.
            Dim exeUri As New Uri(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().CodeBase))
            Dim currentPath As String = exeUri.LocalPath

            With dialog_selectedPath
                .Description = "Select the path to the main folder of existing " & _simName & " installation"
                .ShowNewFolderButton = False
                .SelectedPath = currentPath
            End With

            ' Passing the wrapped handle as owner makes the dialog modal to the WPF window.
            Dim result As System.Windows.Forms.DialogResult = dialog_selectedPath.ShowDialog(New OldWindow(hwnd))

            If result = Windows.Forms.DialogResult.OK Then
                ' Example: choosing C:\P3D for a p3d4 control checks for C:\P3D\Prepar3d.exe.
                Dim checkPath As String = dialog_selectedPath.SelectedPath & "\" & _exeName.Trim
                If System.IO.File.Exists(checkPath) Then
                    ' selectedPath gets a trailing backslash and stays empty on failure; the
                    ' Select below tests that emptiness to decide whether to update anything.
                    selectedPath = dialog_selectedPath.SelectedPath & "\"
                    _currentPath = dialog_selectedPath.SelectedPath
                Else
                    Dim errorMsg As String = "Invalid selected path to" & vbNewLine &
                        _simName
                    ' Only an error message is raised; the simulator settings are left as they
                    ' were.
                    mainVM.ui.ErrorMessage = CType(errorMsg, String)
                End If

                ' Each case builds its fltsimulator_info with a fixed description rather than
                ' _simName and hands it to the setSimulatorInformation command.
                Select Case _fsType
                    Case fltsim_type.fsx
                        If selectedPath <> String.Empty Then
                            Dim simInfo As New UI.fltsimulator_info With {.desc = "Microsoft® FSX", .path = selectedPath, .fsType = fltsim_type.fsx}
                            mainVM.ui.setSimulatorInformation.Execute(simInfo)
                        End If
                    Case fltsim_type.p3d3
                        If selectedPath <> String.Empty Then
                            Dim simInfo As New UI.fltsimulator_info With {.desc = "Lockheed Martin® Prepar3D v3", .path = selectedPath, .fsType = fltsim_type.p3d3}
                            mainVM.ui.setSimulatorInformation.Execute(simInfo)
                        End If
                    Case fltsim_type.p3d4
                        If selectedPath <> String.Empty Then
                            Dim simInfo As New UI.fltsimulator_info With {.desc = "Lockheed Martin® Prepar3D v4", .path = selectedPath, .fsType = fltsim_type.p3d4}
                            mainVM.ui.setSimulatorInformation.Execute(simInfo)
                        End If
                    Case fltsim_type.fsx_steam
                        If selectedPath <> String.Empty Then
                            Dim simInfo As New UI.fltsimulator_info With {.desc = "Dovetail Games® FSX Steam Edition",
                                                                          .path = selectedPath, .fsType = fltsim_type.fsx_steam}
                            mainVM.ui.setSimulatorInformation.Execute(simInfo)
                        End If
                End Select
            End If
        End If
        ' Runs whatever the dialog outcome, including cancel, so the header reflects the settings
        ' after any update.
        reset_color()
    End Sub

    ''' <summary>
    ''' Lets the user choose the directory holding the simulator's cfg file, then refreshes the
    ''' object and cfg paths and the aircraft count for _fsType.
    ''' </summary>
    Private Sub btn_AircraftDirectory_Click(sender As Object, e As RoutedEventArgs) Handles btn_AircraftDirectory.Click
        Dim selectedPath As String = String.Empty
        Dim mainVM As utlive_ViewModel = CType(DataContext, utlive_ViewModel)

        If IsNothing(mainVM) = False Then
            ' set the parent of the dialog box to the current window
            Dim parentWin As Window = FindAncestor(sender)
            Dim hwnd As IntPtr = (New WindowInteropHelper(parentWin)).Handle

            Dim dialog_selectedPath = New System.Windows.Forms.FolderBrowserDialog
            With dialog_selectedPath
                .Description = "Select the cfg file directory of " & _simName
                .ShowNewFolderButton = False
                ' Opens at _currentPath, so a main folder chosen just before is the starting
                ' point.
                .SelectedPath = _currentPath
            End With

            Dim result As System.Windows.Forms.DialogResult = dialog_selectedPath.ShowDialog(New OldWindow(hwnd))
            If result = Windows.Forms.DialogResult.OK Then
                ' The same prepar3d.cfg name is required for every simulator type, the fsx ones
                ' included.
                Dim cfgFile As String = "prepar3d.cfg"
                Dim scenCfgFile As String = "simobjects.cfg"
                selectedPath = dialog_selectedPath.SelectedPath & "\"
                Dim exists As Boolean = mainVM.ui.fscfg_exists(selectedPath, cfgFile)
                ' Fixed ProgramData location of simobjects.cfg; the p3d3 and p3d4 cases both use
                ' this same v4 folder.
                Dim commonDocPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lockheed Martin\Prepar3D v4\"

                ' On a missing cfg the settings stay untouched, but build_available_simulators
                ' below still runs.
                If Not exists Then
                    selectedPath = String.Empty
                    Dim errorMsg As String = "No cfg file found in this path"
                    mainVM.ui.ErrorMessage = CType(errorMsg, String)
                Else
                    Select Case _fsType
                        Case fltsim_type.fsx
                            ' For both FSX editions, objPath and cfgPath are the same chosen cfg
                            ' file, and aircraft paths are read from it with False as the second
                            ' argument.
                            mainVM.ui.settings.fsx_info.objPath = selectedPath & cfgFile
                            mainVM.ui.settings.fsx_info.cfgPath = selectedPath & cfgFile
                            Dim acPaths As List(Of String) = mainVM.ui.read_aircraftPaths_from_cfg(mainVM.ui.settings.fsx_info.objPath, False)

                            If acPaths IsNot Nothing Then
                                Dim fullAcPath As String, withAcPath As Boolean

                                ' Reset before summing so a repeated pick does not add onto the
                                ' previous count.
                                mainVM.ui.settings.fsx_info.numAircraft = 0
                                For Each acInfo In acPaths
                                    ' An entry containing a colon is taken as absolute; otherwise
                                    ' it is appended to the main path, e.g. "C:\FSX\" &
                                    ' "SimObjects\Airplanes" gives "C:\FSX\SimObjects\Airplanes\"
                                    ' after the backslash check.
                                    withAcPath = InStr(acInfo, ":", CompareMethod.Text) > 0
                                    fullAcPath = IIf(withAcPath, acInfo, (mainVM.ui.settings.fsx_info.path & acInfo))

                                    ' Testing acInfo's last character works because fullAcPath
                                    ' always ends with acInfo; a trailing backslash is ensured
                                    ' before counting.
                                    If Right(acInfo, 1) <> "\" Then fullAcPath = fullAcPath & "\"
                                    mainVM.ui.settings.fsx_info.numAircraft += mainVM.ui.count_fs_aircraft(fullAcPath)
                                Next acInfo
                            Else
                                ' No aircraft path list means zero aircraft rather than keeping
                                ' the old count.
                                mainVM.ui.settings.fsx_info.numAircraft = 0
                            End If
                        Case fltsim_type.fsx_steam
                            ' Same handling as the fsx case, applied to the steam_info settings
                            ' entry.
                            mainVM.ui.settings.steam_info.objPath = selectedPath & cfgFile
                            mainVM.ui.settings.steam_info.cfgPath = selectedPath & cfgFile
                            Dim acPaths As List(Of String) = mainVM.ui.read_aircraftPaths_from_cfg(mainVM.ui.settings.steam_info.objPath, False)

                            If acPaths IsNot Nothing Then
                                Dim fullAcPath As String, withAcPath As Boolean

                                mainVM.ui.settings.steam_info.numAircraft = 0
                                For Each acInfo In acPaths
                                    withAcPath = InStr(acInfo, ":", CompareMethod.Text) > 0
                                    fullAcPath = IIf(withAcPath, acInfo, (mainVM.ui.settings.steam_info.path & acInfo))

                                    If Right(acInfo, 1) <> "\" Then fullAcPath = fullAcPath & "\"
                                    mainVM.ui.settings.steam_info.numAircraft += mainVM.ui.count_fs_aircraft(fullAcPath)
                                Next acInfo
                            Else
                                mainVM.ui.settings.steam_info.numAircraft = 0
                            End If
                        Case fltsim_type.p3d3
                            ' For Prepar3D, objPath ignores the chosen folder and points at
                            ' simobjects.cfg under ProgramData; only cfgPath uses the selection,
                            ' and aircraft paths are read with True.
                            mainVM.ui.settings.p3d3_info.objPath = commonDocPath & scenCfgFile
                            mainVM.ui.settings.p3d3_info.cfgPath = selectedPath & cfgFile
                            Dim acPaths As List(Of String) = mainVM.ui.read_aircraftPaths_from_cfg(mainVM.ui.settings.p3d3_info.objPath, True)

                            If acPaths IsNot Nothing Then
                                Dim fullAcPath As String, withAcPath As Boolean

                                mainVM.ui.settings.p3d3_info.numAircraft = 0
                                For Each acInfo In acPaths
                                    withAcPath = InStr(acInfo, ":", CompareMethod.Text) > 0
                                    fullAcPath = IIf(withAcPath, acInfo, (mainVM.ui.settings.p3d3_info.path & acInfo))

                                    If Right(acInfo, 1) <> "\" Then fullAcPath = fullAcPath & "\"
                                    mainVM.ui.settings.p3d3_info.numAircraft += mainVM.ui.count_fs_aircraft(fullAcPath)
                                Next acInfo
                            Else
                                mainVM.ui.settings.p3d3_info.numAircraft = 0
                            End If
                        Case fltsim_type.p3d4
                            ' Same handling as p3d3, applied to the p3d4_info settings entry and
                            ' the same ProgramData file.
                            mainVM.ui.settings.p3d4_info.objPath = commonDocPath & scenCfgFile
                            mainVM.ui.settings.p3d4_info.cfgPath = selectedPath & cfgFile
                            Dim acPaths As List(Of String) = mainVM.ui.read_aircraftPaths_from_cfg(mainVM.ui.settings.p3d4_info.objPath, True)

                            If acPaths IsNot Nothing Then
                                Dim fullAcPath As String, withAcPath As Boolean

                                mainVM.ui.settings.p3d4_info.numAircraft = 0
                                For Each acInfo In acPaths
                                    withAcPath = InStr(acInfo, ":", CompareMethod.Text) > 0
                                    fullAcPath = IIf(withAcPath, acInfo, (mainVM.ui.settings.p3d4_info.path & acInfo))

                                    If Right(acInfo, 1) <> "\" Then fullAcPath = fullAcPath & "\"
                                    mainVM.ui.settings.p3d4_info.numAircraft += mainVM.ui.count_fs_aircraft(fullAcPath)
                                Next acInfo
                            Else
                                mainVM.ui.settings.p3d4_info.numAircraft = 0
                            End If
                    End Select
                End If
            End If
            ' Rebuilt after every outcome, including cancel or a missing cfg, whenever a view
            ' model is present.
            mainVM.ui.build_available_simulators()
        End If
        ' Recolours the header from the availability flag as left by the steps above.
        reset_color()
    End Sub

    ''' <summary>
    ''' Walks visual parents upward; returns Nothing when no PrimaryWindow is above the element.
    ''' </summary>
    Public Function FindAncestor(child As DependencyObject) As PrimaryWindow
        ' Testing starts at the parent, so a PrimaryWindow passed in is not itself returned; the
        ' search recurses once per visual tree level.
        Dim parent As DependencyObject = VisualTreeHelper.GetParent(child)

        If (parent Is Nothing) Then
            Return Nothing
        End If

        Dim ancestor As PrimaryWindow = TryCast(parent, PrimaryWindow)
        If ancestor IsNot Nothing Then
            Return ancestor
        End If

        ' recurse tree upwards
        Return FindAncestor(parent)
    End Function
End Class
End Namespace
