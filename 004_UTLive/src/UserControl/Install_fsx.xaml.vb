' A WPF user control that lets the user point one flight simulator's settings at its install
' folder and at its cfg folder, writing the results into the shared view model. On Loaded, the Tag
' picks one of four fltsim_type values, and the control caches that simulator's description,
' object path and executable name in private fields, which both button handlers then read. The
' main-folder button accepts a folder only if it holds the executable, then forwards it through
' setSimulatorInformation. The cfg button checks for the cfg file, stores its path and recounts
' aircraft across the folders the file lists. Both handlers end by recoloring the header from the
' availability flag, and every dialog is owned by the hosting WPF window through the OldWindow
' wrapper.
Imports System.Windows.Controls.Primitives
Imports DataContainers
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Media.Animation

Namespace UserControl
Partial Public Class install_fsx
    Inherits System.Windows.Controls.UserControl

    'private member

    Private _simName As String = String.Empty
    ''' <summary>
    ''' File name that must exist in the chosen main folder for that folder to be accepted; set per
    ''' simulator type on Loaded.
    ''' </summary>
    Private _exeName As String = String.Empty
    ''' <summary>
    ''' Stays at its default until Loaded parses the Tag; reset_color and both click handlers branch
    ''' on it.
    ''' </summary>
    Private _fsType As fltsim_type = fltsim_type.fsx
    ''' <summary>
    ''' Starting folder for the cfg dialog; loaded from objPath and replaced by the main folder
    ''' after a valid pick.
    ''' </summary>
    Private _currentPath As String = String.Empty

#Region "Constructor"
    ''' <summary>
    ''' Initializes a new instance of the install_fsx class.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "event handler"
    ''' <summary>
    ''' Needs the DataContext to be a utlive_ViewModel, since DirectCast throws for any other
    ''' non-null type. The Tag must hold a fltsim_type member name, or Enum.Parse throws.
    ''' </summary>
    Private Sub install_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim VM As utlive_ViewModel = DirectCast(Me.DataContext, utlive_ViewModel)
        ' With no DataContext yet, the fields keep their defaults and the header is left
        ' uncolored.
        If VM Is Nothing Then Return
        Dim LocFSType As fltsim_type = DirectCast([Enum].Parse(GetType(fltsim_type), Me.Tag), fltsim_type)
        _fsType = LocFSType

        ' A value outside these four cases leaves the name, path and executable as empty strings.
        Select Case LocFSType
            Case fltsim_type.fsx
                _simName = VM.ui.settings.fsx_info.desc
                _currentPath = VM.ui.settings.fsx_info.objPath
                _exeName = "fsx.exe"

            Case fltsim_type.p3d2
                _simName = VM.ui.settings.p3d2_info.desc
                _currentPath = VM.ui.settings.p3d2_info.objPath
                _exeName = "Prepar3d.exe"

            Case fltsim_type.p3d3
                _simName = VM.ui.settings.p3d3_info.desc
                _currentPath = VM.ui.settings.p3d3_info.objPath
                _exeName = "Prepar3d.exe"

            Case fltsim_type.steam
                _simName = VM.ui.settings.steam_info.desc
                _currentPath = VM.ui.settings.steam_info.objPath
                _exeName = "fsx.exe"
        End Select
        reset_color()

    End Sub

    ''' <summary>
    ''' Maps _fsType to that simulator's available flag and colors the header light blue when it is
    ''' set, light red otherwise. FindResource throws if either brush key is missing from the
    ''' resource scope.
    ''' </summary>
    Private Sub reset_color()
        Dim VM As utlive_ViewModel = DirectCast(Me.DataContext, utlive_ViewModel)
        If VM IsNot Nothing Then
            Dim LocAvail As Boolean = False
            Select Case _fsType
                Case fltsim_type.fsx
                    LocAvail = VM.ui.settings.fsx_info.available
                Case fltsim_type.p3d2
                    LocAvail = VM.ui.settings.p3d2_info.available
                Case fltsim_type.p3d3
                    LocAvail = VM.ui.settings.p3d3_info.available
                Case fltsim_type.steam
                    LocAvail = VM.ui.settings.steam_info.available
            End Select
            If LocAvail Then
                Me.txt_Header.Foreground = Me.FindResource("theme.SolidBrush.blue.light")
            Else
                Me.txt_Header.Foreground = Me.FindResource("theme.SolidBrush.red.light")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick the main install folder, validates it by the executable's presence, and
    ''' on success passes a new fltsimulator_info to the view model's setSimulatorInformation
    ''' command.
    ''' </summary>
    Private Sub btn_PathDialog_Click(sender As Object, e As RoutedEventArgs) Handles btn_MainDirectory.Click
        Dim LocLogomFile As String = String.Empty
        Dim LocSimPath As String = String.Empty
        Dim CountAC As Integer = 0

        Dim VM As utlive_ViewModel = DirectCast(Me.DataContext, utlive_ViewModel)
        If VM Is Nothing Then Return

        Dim ParentWin As Window = FindAncestor(Of Window)(sender)
        Dim winIntPtr As New WIndows.Interop.WindowInteropHelper(ParentWin)

        Dim OldWindow As New OldWindow(winIntPtr.Handle)

        ' The dialog starts in the running assembly's folder, not in the stored path: CodeBase is
        ' a file URI, so its directory part is parsed as a Uri and LocalPath turns it back into a
        ' local path.
        Dim assemblyCodeBase As String = System.Reflection.Assembly.GetExecutingAssembly().CodeBase
        Dim LocURI As New Uri(System.IO.Path.GetDirectoryName(assemblyCodeBase))
        Dim LocPath As String = LocURI.LocalPath

        Dim fbd As New System.Windows.Forms.FolderBrowserDialog
        fbd.Description = "Select the path to the main folder of existing " + _simName + " installation"

        fbd.ShowNewFolderButton = False
        fbd.SelectedPath = LocPath
        ' Passing the owner makes the WinForms dialog modal to the WPF window that holds this
        ' control.
        Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog(OldWindow)
        If result = Windows.Forms.DialogResult.OK Then
            ' Example: picking D:\Sim checks D:\Sim\ plus the executable name. LocSimPath then
            ' gets a trailing backslash (D:\Sim\), while _currentPath keeps D:\Sim without one.
            Dim LocFSExe As String = fbd.SelectedPath + "\" + _exeName.Trim
            If System.IO.File.Exists(LocFSExe) Then
                LocSimPath = fbd.SelectedPath + "\"
                _currentPath = fbd.SelectedPath
            Else
                ' The error goes through VM.ui.ErrorMessage. LocSimPath stays empty, so every case
                ' below exits without calling the command.
                Dim LocErrText As String = "Invalid selected path to" & vbCrLf & _simName
                VM.ui.ErrorMessage = LocErrText
            End If

            ' Each case sends a fixed description, the simulator type and the backslash-terminated
            ' path. Only the path comes from the dialog.
            Select Case _fsType
                Case fltsim_type.fsx
                    If LocSimPath = String.Empty Then Exit Select

                    VM.ui.setSimulatorInformation.Execute(New DataContainers.UI.fltsimulator_info With {.desc = "Microsoft® FSX", .path = LocSimPath, .fsType = DataContainers.fltsim_type.fsx})
                Case fltsim_type.p3d2
                    If LocSimPath = String.Empty Then Exit Select

                    VM.ui.setSimulatorInformation.Execute(New DataContainers.UI.fltsimulator_info With {.desc = "Lockheed Martin® Prepar3D v2", .path = LocSimPath, .fsType = DataContainers.fltsim_type.p3d2})
                Case fltsim_type.p3d3
                    If LocSimPath = String.Empty Then Exit Select

                    VM.ui.setSimulatorInformation.Execute(New DataContainers.UI.fltsimulator_info With {.desc = "Lockheed Martin® Prepar3D v3", .path = LocSimPath, .fsType = DataContainers.fltsim_type.p3d3})
                Case fltsim_type.steam
                    If LocSimPath = String.Empty Then Exit Select

                    VM.ui.setSimulatorInformation.Execute(New DataContainers.UI.fltsimulator_info With {.desc = "Dovetail Games® FSX Steam Edition", .path = LocSimPath, .fsType = DataContainers.fltsim_type.steam})
            End Select
        End If

        ' Runs on cancel and on failure too, so the header always matches the current availability
        ' flag.
        reset_color()
    End Sub

    ''' <summary>
    ''' Lets the user pick the folder holding the simulator's cfg file. It stores the cfg path in
    ''' that simulator's settings, then recomputes numAircraft from the aircraft folders the cfg
    ''' lists.
    ''' </summary>
    Private Sub btn_AircraftDirectory_Click(sender As Object, e As RoutedEventArgs) Handles btn_AircraftDirectory.Click
        Dim LocCFGPath As String = String.Empty

        Dim VM As utlive_ViewModel = DirectCast(Me.DataContext, utlive_ViewModel)
        If VM Is Nothing Then Return

        Dim ParentWin As Window = FindAncestor(Of Window)(sender)
        Dim winIntPtr As New WIndows.Interop.WindowInteropHelper(ParentWin)

        Dim OldWindow As New OldWindow(winIntPtr.Handle)

        Dim fbd As New System.Windows.Forms.FolderBrowserDialog
        fbd.Description = "Select the cfg file directory of " + _simName
        fbd.ShowNewFolderButton = False
        ' The dialog opens at _currentPath, which is either the loaded objPath or the last main
        ' folder accepted.
        fbd.SelectedPath = _currentPath
        Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog(OldWindow)
        If result = Windows.Forms.DialogResult.OK Then
            ' The cfg file of the simulator: fsx.cfg, fsx_se.cfg for the Steam edition, prepar3d.cfg.
            Dim LocPathCFGFile As String = "fsx.cfg"
            If _fsType = fltsim_type.steam Then LocPathCFGFile = "fsx_se.cfg"
            If _fsType = fltsim_type.p3d2 OrElse _fsType = fltsim_type.p3d3 Then LocPathCFGFile = "prepar3d.cfg"
            Dim locPathCFGFileName As String = LocPathCFGFile
            LocCFGPath = fbd.SelectedPath + "\"
            ' The folder, ending in a backslash, and the file name are passed separately.
            Dim LocAvail As Boolean = VM.ui.fscfg_exists(LocCFGPath, LocPathCFGFile)
            If Not LocAvail Then
                ' On failure the settings are left untouched and only the error message is set.
                LocCFGPath = String.Empty
                Dim LocErrText As String = "No cfg file found in this path"
                VM.ui.ErrorMessage = LocErrText
            Else
                Select Case _fsType
                    Case fltsim_type.fsx
                        ' objPath and cfgPath both receive the full cfg file path. The next Loaded
                        ' reads objPath back into _currentPath.
                        VM.ui.settings.fsx_info.objPath = LocCFGPath + LocPathCFGFile
                        VM.ui.settings.fsx_info.cfgPath = LocCFGPath + LocPathCFGFile
                        ' The second argument is False for this type and for steam, and True for
                        ' both p3d types. A Nothing result zeroes the aircraft count.
                        Dim LocACPathList As List(Of String) = VM.ui.read_aircraftPaths_from_cfg(VM.ui.settings.fsx_info.objPath, False)
                        If LocACPathList IsNot Nothing Then
                            'reset acf
                            VM.ui.settings.fsx_info.numAircraft = 0
                            For Each elem In LocACPathList
                                ' An entry containing a colon is taken as absolute; otherwise it
                                ' is appended to the simulator's path. Example: path D:\Sim\ plus
                                ' entry SimObjects\Airplanes gives D:\Sim\SimObjects\Airplanes\
                                ' after the next step. IIf evaluates both branches.
                                Dim LocAbsStatus As Boolean = InStr(elem, ":", CompareMethod.Text) > 0
                                Dim LocAbsfsPath As String = IIf(LocAbsStatus, elem, VM.ui.settings.fsx_info.path + elem)

                                ' Ensures count_fs_aircraft always receives a folder path ending
                                ' in a backslash.
                                If Right(elem, 1) <> "\" Then LocAbsfsPath += "\"

                                ' Counts are summed over every listed folder. The total is zeroed
                                ' before the loop, so picking the folder again does not add to the
                                ' old count.
                                VM.ui.settings.fsx_info.numAircraft += VM.ui.count_fs_aircraft(LocAbsfsPath)
                            Next
                        Else
                            VM.ui.settings.fsx_info.numAircraft = 0 'rest acf list
                        End If


                    ' Same steps as above, applied to the steam settings block.
                    Case fltsim_type.steam
                        VM.ui.settings.steam_info.objPath = LocCFGPath + LocPathCFGFile
                        VM.ui.settings.steam_info.cfgPath = LocCFGPath + LocPathCFGFile
                        Dim LocACPathList As List(Of String) = VM.ui.read_aircraftPaths_from_cfg(VM.ui.settings.steam_info.objPath, False)
                        If LocACPathList IsNot Nothing Then
                            'reset acf
                            VM.ui.settings.steam_info.numAircraft = 0
                            For Each elem In LocACPathList
                                Dim LocAbsStatus As Boolean = InStr(elem, ":", CompareMethod.Text) > 0
                                Dim LocAbsfsPath As String = IIf(LocAbsStatus, elem, VM.ui.settings.steam_info.path + elem)

                                If Right(elem, 1) <> "\" Then LocAbsfsPath += "\"

                                VM.ui.settings.steam_info.numAircraft += VM.ui.count_fs_aircraft(LocAbsfsPath)
                            Next
                        Else
                            VM.ui.settings.steam_info.numAircraft = 0 'reset acf list
                        End If

                    ' Same steps, against the p3d2 settings block, with True passed when reading
                    ' the cfg.
                    Case fltsim_type.p3d2
                        VM.ui.settings.p3d2_info.objPath = LocCFGPath + locPathCFGFileName
                        VM.ui.settings.p3d2_info.cfgPath = LocCFGPath + LocPathCFGFile
                        Dim LocACPathList As List(Of String) = VM.ui.read_aircraftPaths_from_cfg(VM.ui.settings.p3d2_info.objPath, True)
                        If LocACPathList IsNot Nothing Then
                            'reset acf
                            VM.ui.settings.p3d2_info.numAircraft = 0
                            For Each elem In LocACPathList
                                Dim LocAbsStatus As Boolean = InStr(elem, ":", CompareMethod.Text) > 0
                                Dim LocAbsfsPath As String = IIf(LocAbsStatus, elem, VM.ui.settings.p3d2_info.path + elem)

                                If Right(elem, 1) <> "\" Then LocAbsfsPath += "\"

                                VM.ui.settings.p3d2_info.numAircraft += VM.ui.count_fs_aircraft(LocAbsfsPath)
                            Next
                        Else
                            VM.ui.settings.p3d2_info.numAircraft = 0 'reset acf list                      
                        End If

                    ' Same steps, against the p3d3 settings block, with True passed when reading
                    ' the cfg.
                    Case fltsim_type.p3d3
                        VM.ui.settings.p3d3_info.objPath = LocCFGPath + locPathCFGFileName
                        VM.ui.settings.p3d3_info.cfgPath = LocCFGPath + LocPathCFGFile
                        Dim LocACPathList As List(Of String) = VM.ui.read_aircraftPaths_from_cfg(VM.ui.settings.p3d3_info.objPath, True)
                        If LocACPathList IsNot Nothing Then
                            'reset acf
                            VM.ui.settings.p3d3_info.numAircraft = 0
                            For Each elem In LocACPathList
                                Dim LocAbsStatus As Boolean = InStr(elem, ":", CompareMethod.Text) > 0
                                Dim LocAbsfsPath As String = IIf(LocAbsStatus, elem, VM.ui.settings.p3d3_info.path + elem)

                                If Right(elem, 1) <> "\" Then LocAbsfsPath += "\"

                                VM.ui.settings.p3d3_info.numAircraft += VM.ui.count_fs_aircraft(LocAbsfsPath)
                            Next
                        Else
                            VM.ui.settings.p3d3_info.numAircraft = 0 'reset acf list
                        End If
                End Select
            End If
        End If
        ' Rebuilds the available simulator list after every outcome, including cancel, before the
        ' header is recolored.
        VM.ui.build_available_simulators()
        reset_color()
    End Sub
#End Region

    ''' <summary>
    ''' Walks up the visual tree by recursion, starting at the parent so the element itself is never
    ''' returned. Returns the nearest ancestor of type T, or Nothing once the root is passed.
    ''' </summary>
    Public Function FindAncestor(Of T As Class)(dependencyObject As DependencyObject) As T
        Dim parent As DependencyObject = System.Windows.Media.VisualTreeHelper.GetParent(dependencyObject)
        If parent Is Nothing Then Return Nothing
        Dim ancestor As T = TryCast(parent, T)
        If ancestor Is Nothing Then Return FindAncestor(Of T)(parent)
        Return ancestor
    End Function

#Region "Classes"
    ''' <summary>
    ''' Wraps a native window handle in IWin32Window, so WinForms dialogs can take the WPF window
    ''' found through WindowInteropHelper as their owner.
    ''' </summary>
    Private Class OldWindow : Implements System.Windows.Forms.IWin32Window
        Private _handle As IntPtr
        Public Sub New(handle As IntPtr)
            _handle = handle
        End Sub
        ReadOnly Property Handle As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return _handle
            End Get

        End Property
    End Class

#End Region

End Class
End Namespace
