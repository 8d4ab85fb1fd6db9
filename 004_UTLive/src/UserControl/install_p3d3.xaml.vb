' Lets the user point the program at one flight simulator's main folder and at its cfg folder, and
' writes the choices into the shared view model. On load, the control's Tag picks which of four
' simulator types it serves, and that simulator's display name, executable name and current object
' path are copied into private fields that both button handlers then read. The main-folder button
' accepts a folder only if it holds the expected executable, then passes a new info record to the
' view model's setSimulatorInformation command. The cfg-folder button checks for a cfg file, sets
' the object and cfg paths and recounts the aircraft. Both handlers end by recolouring the header
' from the simulator's availability flag, and both expect the control to sit under a PrimaryWindow
' so their folder dialogs have an owner.
Imports DataContainers
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media

Namespace UserControl
Public Class install_p3d3

    ''' <summary>
    ''' Display name of the simulator, shown in dialog titles and error text.
    ''' </summary>
    Private _simName As String = String.Empty
    ''' <summary>
    ''' Executable whose presence in a folder marks it as a valid main simulator folder.
    ''' </summary>
    Private _exeName As String = String.Empty
    ''' <summary>
    ''' Simulator this control serves; it stays at the FSX default until the Loaded handler parses
    ''' Tag.
    ''' </summary>
    Private _fsType As fltsim_type = fltsim_type.FSX
    ''' <summary>
    ''' Starting folder for the cfg dialog: the stored object path after load, replaced by the main
    ''' folder once one passes the executable check.
    ''' </summary>
    Private _currentPath As String = String.Empty

    Private Sub install_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' If DataContext is Nothing, the whole setup is skipped and the fields keep their
        ' defaults.
        Dim vm = CType(DataContext, utlive_ViewModel)
        If vm IsNot Nothing Then

            ' (1) Initialise the variables
            ' ----------------------------
            Dim simT = CType([Enum].Parse(GetType(fltsim_type), CStr(Me.Tag)), fltsim_type)
            ' Tag must hold the exact name of an enum member, such as P3Dv3; Enum.Parse throws on
            ' any other text, including an empty Tag.
            _fsType = simT

            ' Both Prepar3D types check for the same executable, and so do both FSX types; a value
            ' outside these four cases leaves the fields unchanged.
            Select Case simT
                Case fltsim_type.FSX
                    _simName = vm.ui.settings.fsx_info.desc
                    _currentPath = vm.ui.settings.fsx_info.objPath
                    _exeName = "fsx.exe"

                Case fltsim_type.P3Dv3

                    _simName = vm.ui.settings.p3d3_info.desc
                    _currentPath = vm.ui.settings.p3d3_info.objPath
                    _exeName = "Prepar3d.exe"

                Case fltsim_type.P3Dv4

                    _simName = vm.ui.settings.p3d4_info.desc
                    _currentPath = vm.ui.settings.p3d4_info.objPath
                    _exeName = "Prepar3d.exe"

                Case fltsim_type.FSX_Steam

                    _simName = vm.ui.settings.steam_info.desc
                    _currentPath = vm.ui.settings.steam_info.objPath
                    _exeName = "fsx.exe"

            End Select

            ' Colours the header as soon as the fields are set, so it shows availability before
            ' any button is used.
            reset_color()

        End If

    End Sub

    ''' <summary>
    ''' Turns the header light blue when the current simulator's available flag is set and light red
    ''' otherwise; FindResource throws if either brush key is missing.
    ''' </summary>
    Private Sub reset_color()

        Dim vm = CType(DataContext, utlive_ViewModel)
        If vm IsNot Nothing Then

            Dim available As Boolean = False
            Select Case _fsType
                Case fltsim_type.FSX
                    available = vm.ui.settings.fsx_info.available
                Case fltsim_type.P3Dv3
                    available = vm.ui.settings.p3d3_info.available
                Case fltsim_type.P3Dv4
                    available = vm.ui.settings.p3d4_info.available
                Case fltsim_type.FSX_Steam
                    available = vm.ui.settings.steam_info.available
            End Select

            If available Then
                txt_Header.Foreground = Me.FindResource("theme.SolidBrush.blue.light")
            Else
                txt_Header.Foreground = Me.FindResource("theme.SolidBrush.red.light")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick the main simulator folder, checks it for the executable, and registers it
    ''' with the view model.
    ''' </summary>
    Private Sub btn_PathDialog_Click(sender As Object, e As RoutedEventArgs) Handles btn_MainDirectory.Click

        Dim prvw As IntPtr
        Dim currentPath As String = String.Empty
        Dim verifiedPath As String = String.Empty

        Dim rest As String
        Dim tt As Integer = 0

        Dim vm = CType(DataContext, utlive_ViewModel)
        If vm IsNot Nothing Then

            ' This needs the control to sit inside a PrimaryWindow. The handle makes the folder
            ' dialog modal over that window.
            Dim ancestor As PrimaryWindow = FindAncestor(sender)
            Dim windowHelper = New WindowInteropHelper(ancestor)
            prvw = windowHelper.Handle

            ' CodeBase is a URI, so the folder name goes through Uri.LocalPath to get a plain
            ' file-system path for the dialog.
            Dim u As New System.Uri(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().CodeBase))
            currentPath = u.LocalPath

            Dim FolderDialog As New System.Windows.Forms.FolderBrowserDialog
            FolderDialog.Description = "Select the path to the main folder of existing " & _simName & " installation"
            FolderDialog.ShowNewFolderButton = False

            ' This dialog opens at the program's own folder, not at _currentPath as the cfg dialog
            ' does.
            FolderDialog.SelectedPath = currentPath

            ' OldWindow wraps the WPF window handle so the WinForms dialog can use it as its modal
            ' owner.
            Dim DialogResult As System.Windows.Forms.DialogResult = FolderDialog.ShowDialog(New OldWindow(prvw))

            If DialogResult = Windows.Forms.DialogResult.OK Then
                ' Builds the file to test from the chosen folder; for example, D:\Sim with fsx.exe
                ' checks D:\Sim\fsx.exe.
                Dim verifyFilePath = FolderDialog.SelectedPath & "\" & _exeName.Trim
                If System.IO.File.Exists(verifyFilePath) Then
                    ' verifiedPath keeps a trailing backslash, while _currentPath is stored
                    ' without one.
                    verifiedPath = FolderDialog.SelectedPath & "\"
                    _currentPath = FolderDialog.SelectedPath
                Else
                    ' On a failed check, verifiedPath stays empty, so every case below exits
                    ' without calling the view model.
                    rest = "Invalid selected path to" & vbCrLf & _simName
                    vm.ui.ErrorMessage = rest
                End If

                ' Each case sends a fresh record with a fixed description, the folder ending in a
                ' backslash, and the matching type.
                Select Case _fsType
                    Case fltsim_type.FSX
                        If verifiedPath = String.Empty Then
                            Exit Select
                        End If
                        Dim siminfo As New UI.fltsimulator_info
                        siminfo.desc = "Microsoft® FSX"
                        siminfo.path = verifiedPath
                        siminfo.fsType = fltsim_type.FSX
                        vm.ui.setSimulatorInformation.Execute(siminfo)

                    Case fltsim_type.P3Dv3
                        If verifiedPath = String.Empty Then
                            Exit Select
                        End If
                        Dim siminfo As New UI.fltsimulator_info
                        siminfo.desc = "Lockheed Martin® Prepar3D v3"
                        siminfo.path = verifiedPath
                        siminfo.fsType = fltsim_type.P3Dv3
                        vm.ui.setSimulatorInformation.Execute(siminfo)

                    Case fltsim_type.P3Dv4
                        If verifiedPath = String.Empty Then
                            Exit Select
                        End If
                        Dim siminfo As New UI.fltsimulator_info
                        siminfo.desc = "Lockheed Martin® Prepar3D v4"
                        siminfo.path = verifiedPath
                        siminfo.fsType = fltsim_type.P3Dv4
                        vm.ui.setSimulatorInformation.Execute(siminfo)

                    Case fltsim_type.FSX_Steam
                        If verifiedPath = String.Empty Then
                            Exit Select
                        End If
                        Dim siminfo As New UI.fltsimulator_info
                        siminfo.desc = "Dovetail Games® FSX Steam Edition"
                        siminfo.path = verifiedPath
                        siminfo.fsType = fltsim_type.FSX_Steam
                        vm.ui.setSimulatorInformation.Execute(siminfo)

                End Select

            End If
        End If

        ' Runs even after a cancel or a failed check, so the header always reflects the view
        ' model's current state.
        reset_color()

    End Sub

    ''' <summary>
    ''' Lets the user pick the folder holding the simulator's cfg file, then sets the object and cfg
    ''' paths and recounts the aircraft.
    ''' </summary>
    Private Sub btn_AircraftDirectory_Click(sender As Object, e As RoutedEventArgs) Handles btn_AircraftDirectory.Click

        Dim prvw As IntPtr
        Dim verifiedPath As String = String.Empty

        Dim vm = CType(DataContext, utlive_ViewModel)
        If vm IsNot Nothing Then

            Dim ancestor As PrimaryWindow = FindAncestor(sender)
            Dim windowHelper = New WindowInteropHelper(ancestor)
            prvw = windowHelper.Handle

            Dim aircraftFolder As New System.Windows.Forms.FolderBrowserDialog
            aircraftFolder.Description = "Select the cfg file directory of " & _simName
            aircraftFolder.ShowNewFolderButton = False
            ' Opens at the folder remembered from load or from the main-folder button.
            aircraftFolder.SelectedPath = _currentPath

            Dim DialogResult As System.Windows.Forms.DialogResult = aircraftFolder.ShowDialog(New OldWindow(prvw))

            If DialogResult = Windows.Forms.DialogResult.OK Then
                ' The prepar3d.cfg name is the file checked for every simulator type, including
                ' both FSX types.
                Dim fsxstr As String = "prepar3d.cfg"
                Dim simstr As String = "simobjects.cfg"         ' Simobjects.cfg, we use Prepar3d.cfg to indicate Prepar3d appdata location
                verifiedPath = aircraftFolder.SelectedPath & "\"

                Dim config_ok = vm.ui.fscfg_exists(verifiedPath, fsxstr)
                ' Used only by the P3Dv3 case: the common application data folder plus a fixed
                ' subfolder.
                Dim activePath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lockheed Martin\Prepar3D v3\"

                ' On failure, no paths or counts change, but the available-simulator list is still
                ' rebuilt and the header recoloured below.
                If Not config_ok Then
                    verifiedPath = String.Empty
                    Dim uit = "No cfg file found in this path"
                    vm.ui.ErrorMessage = uit
                Else

                    ' FSX types point both object and cfg paths at the cfg file in the chosen
                    ' folder and read it with False. Prepar3D types point the object path at
                    ' simobjects.cfg under common application data, keep the cfg path in the
                    ' chosen folder, and read with True.
                    Select Case _fsType
                        Case fltsim_type.FSX

                            ' --------- We will not use FSX.cfg for this, we will also set cfg path here for FSX
                            vm.ui.settings.fsx_info.objPath = verifiedPath & fsxstr
                            vm.ui.settings.fsx_info.cfgPath = verifiedPath & fsxstr

                            ' A Nothing result sets the count to zero; otherwise each listed
                            ' folder is counted and summed.
                            Dim fspaths = vm.ui.read_aircraftPaths_from_cfg(vm.ui.settings.fsx_info.objPath, False)

                            If fspaths IsNot Nothing Then
                                ' The count is zeroed before summing, so picking the folder again
                                ' does not add to the old total.
                                vm.ui.settings.fsx_info.numAircraft = 0
                                For Each s_path In fspaths

                                    ' A colon marks an absolute path. Otherwise the entry is taken
                                    ' as relative to the main folder; for example, path D:\Sim\
                                    ' plus SimObjects\Airplanes gives D:\Sim\SimObjects\Airplanes\
                                    ' after the backslash is added.
                                    Dim hascolon = InStr(s_path, ":", CompareMethod.Text) > 0
                                    Dim thispath As String = IIf(hascolon, s_path, vm.ui.settings.fsx_info.path & s_path)    ' To cater for both Fixed SimObjects and Pathed directories
                                    ' The test looks at the end of s_path, which is also the end
                                    ' of thispath, so exactly one trailing backslash is ensured.
                                    If Right(s_path, 1) <> "\" Then thispath += "\"

                                    ' --------- Count the aircraft  ----------
                                    vm.ui.settings.fsx_info.numAircraft += vm.ui.count_fs_aircraft(thispath)

                                Next
                            Else
                                vm.ui.settings.fsx_info.numAircraft = 0
                            End If

                        ' Same steps as the FSX case, applied to the Steam edition's settings.
                        Case fltsim_type.FSX_Steam

                            vm.ui.settings.steam_info.objPath = verifiedPath & fsxstr
                            vm.ui.settings.steam_info.cfgPath = verifiedPath & fsxstr

                            Dim fspaths = vm.ui.read_aircraftPaths_from_cfg(vm.ui.settings.steam_info.objPath, False)

                            If fspaths IsNot Nothing Then
                                vm.ui.settings.steam_info.numAircraft = 0
                                For Each s_path In fspaths

                                    Dim hascolon = InStr(s_path, ":", CompareMethod.Text) > 0
                                    Dim thispath As String = IIf(hascolon, s_path, vm.ui.settings.steam_info.path & s_path)    ' To cater for both Fixed SimObjects and Pathed directories
                                    If Right(s_path, 1) <> "\" Then thispath += "\"

                                    ' --------- Count the aircraft  ----------
                                    vm.ui.settings.steam_info.numAircraft += vm.ui.count_fs_aircraft(thispath)

                                Next
                            Else
                                vm.ui.settings.steam_info.numAircraft = 0
                            End If


                        ' The object path comes from activePath rather than the chosen folder, so
                        ' only the cfg path depends on the user's pick.
                        Case fltsim_type.P3Dv3
                            vm.ui.settings.p3d3_info.objPath = activePath & simstr
                            vm.ui.settings.p3d3_info.cfgPath = verifiedPath & fsxstr

                            ' Reads the paths with True, the flag the Prepar3D cases use.
                            Dim p3d3paths = vm.ui.read_aircraftPaths_from_cfg(vm.ui.settings.p3d3_info.objPath, True)

                            If p3d3paths IsNot Nothing Then
                                vm.ui.settings.p3d3_info.numAircraft = 0
                                For Each s_path In p3d3paths

                                    Dim hascolon = InStr(s_path, ":", CompareMethod.Text) > 0
                                    Dim thispath As String = IIf(hascolon, s_path, vm.ui.settings.p3d3_info.path & s_path)    ' To cater for both Fixed SimObjects and Pathed directories
                                    If Right(s_path, 1) <> "\" Then thispath += "\"

                                    ' --------- Count the aircraft  ----------
                                    vm.ui.settings.p3d3_info.numAircraft += vm.ui.count_fs_aircraft(thispath)

                                Next
                            Else
                                vm.ui.settings.p3d3_info.numAircraft = 0
                            End If

                        Case fltsim_type.P3Dv4
                            ' Builds its common application data path inline, with the version 4
                            ' subfolder.
                            vm.ui.settings.p3d4_info.objPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lockheed Martin\Prepar3D v4\" & simstr
                            vm.ui.settings.p3d4_info.cfgPath = verifiedPath & fsxstr

                            Dim p3d4paths = vm.ui.read_aircraftPaths_from_cfg(vm.ui.settings.p3d4_info.objPath, True)

                            If p3d4paths IsNot Nothing Then
                                vm.ui.settings.p3d4_info.numAircraft = 0
                                For Each s_path In p3d4paths

                                    Dim hascolon = InStr(s_path, ":", CompareMethod.Text) > 0
                                    Dim thispath As String = IIf(hascolon, s_path, vm.ui.settings.p3d4_info.path & s_path)    ' To cater for both Fixed SimObjects and Pathed directories
                                    If Right(s_path, 1) <> "\" Then thispath += "\"

                                    ' --------- Count the aircraft  ----------
                                    vm.ui.settings.p3d4_info.numAircraft += vm.ui.count_fs_aircraft(thispath)

                                Next
                            Else
                                vm.ui.settings.p3d4_info.numAircraft = 0
                            End If

                    End Select

                End If

            End If

            ' Rebuilt after every outcome, including a cancel or a missing cfg file, so the list
            ' matches the settings just written.
            vm.ui.build_available_simulators()
        End If

        reset_color()

    End Sub

    ''' <summary>
    ''' This walks up the visual tree one parent at a time. It returns Nothing if no PrimaryWindow is
    ''' found before the root.
    ''' </summary>
    Public Function FindAncestor(dependencyObject As DependencyObject) As PrimaryWindow
        Dim parent As DependencyObject = VisualTreeHelper.GetParent(dependencyObject)
        If parent Is Nothing Then Return Nothing
        Dim ancestor As PrimaryWindow = TryCast(parent, PrimaryWindow)
        ' The search starts at the sender's parent, so the sender itself is never returned; the
        ' recursion depth equals the number of levels climbed.
        Return If(ancestor IsNot Nothing, ancestor, FindAncestor(parent))
    End Function

    ''' <summary>
    ''' Minimal IWin32Window adapter around a raw window handle, letting WinForms dialogs take a WPF
    ''' window as their owner.
    ''' </summary>
    Private Class OldWindow
        Implements System.Windows.Forms.IWin32Window
        Private _handle As IntPtr
        Public Sub New(handle As IntPtr)
            _handle = handle
        End Sub

        ''' <summary>
        ''' Private, so the handle can be read only through the IWin32Window interface that the
        ''' dialogs use.
        ''' </summary>
        Private ReadOnly Property Handle As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return _handle
            End Get
        End Property
    End Class

End Class
End Namespace
