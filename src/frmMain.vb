' Drives a 3D stereo mode for Microsoft Flight Simulator X from a Windows Forms window. The window
' is sent to a chosen monitor and split into left and right views by writing one of several
' fsxFOV.ini presets and briefly running fsxfov3.exe. Start and stop capture share state such as
' DestScn, Mode3D, WindowBarHeight, the view click points and On3D. Startup must set RunPath
' before the preferences, cameras and screens are read. The SimConnect link adds menu items that
' are removed on disconnect and on close.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lstMenu As System.Windows.Forms.ListBox
    Friend WithEvents optTBFull As System.Windows.Forms.RadioButton
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdResume As System.Windows.Forms.Button
    Friend WithEvents chkOverrideAltEnter As System.Windows.Forms.CheckBox
    Friend WithEvents chkOverrideACDetection As System.Windows.Forms.CheckBox
    Friend WithEvents tmrZoomReset As System.Windows.Forms.Timer
    Friend WithEvents tmrViewReset As System.Windows.Forms.Timer
    Friend WithEvents cmdReDetectScreens As System.Windows.Forms.Button

#Region "Variables"
    Public Shared ReadOnly Property AllScreens() As Screen()
        Get
        End Get
    End Property

    ''' <summary>
    ''' GetPixel returns a COLORREF with red in the low byte, green in the next and blue in the
    ''' third, so the masks and shifts rebuild an RGB Color. A desktop DC is taken from
    ''' GetWindowDC(IntPtr.Zero) and released once the single pixel has been read.
    ''' </summary>
    Public Function GetPixelColor(x As Integer, y As Integer) As Color
        Dim hdc As IntPtr = GetWindowDC(IntPtr.Zero)
        Dim ColorRef As UInteger = GetPixel(hdc, x, y)
        Call ReleaseDC(IntPtr.Zero, hdc)
        Return Color.FromArgb(ColorRef And &H000000FFL, (ColorRef And &H0000FF00L) >> 8, (ColorRef And &H00FF0000L) >> 16)
    End Function
#End Region

#Region "File IO"

    ''' <summary>
    ''' Asks SimConnect to save the current flight as Current3D under RunPath, which StartCapture
    ''' loads back later. ResumeToAfterSave is set before tmrSaveDelay is enabled, so it already
    ''' holds ResumeTo when that timer first ticks.
    ''' </summary>
    Public Sub SaveForPatch(ByVal ResumeTo As String)
        AppActivate("Microsoft Flight Simulator X")
        ResumeToAfterSave = ResumeTo
        fsx_simconnect.FlightSave(RunPath & "\Current3D", "Current 3D Flight", "Flight with current aircraft/location/time for patching with 3D cameras", 0)
        tmrSaveDelay.Enabled = True
    End Sub
#End Region


#Region "Window Control"
    ''' <summary>
    ''' Undoes StartCapture: linking is turned off, SettingUp is raised, the standard FOV preset is
    ''' restored, and fsxfov3.exe is run and later closed by tmrCloseFSXFOV3. On3D stays True if the
    ''' file copy throws UnauthorizedAccessException, because that jump skips the assignment.
    ''' </summary>
    Public Sub StopCapture()
        LinkOff()
        SettingUp = True
        AppActivate("Microsoft Flight Simulator X")
        Try
            System.IO.File.Copy(RunPath & "\Standard_FSXFOV.ini", RunPath & "\fsxFOV.ini", True)
            Shell(RunPath & "\fsxfov3.exe")
            tmrCloseFSXFOV3.Enabled = True
            On3D = False
        Catch ex As UnauthorizedAccessException
            PathAccessException()
        End Try
    End Sub

    ''' <summary>
    ''' One-shot, like the program's other timers: fsxfov3.exe has had time to apply the settings.
    ''' </summary>
    Private Sub tmrCloseFSXFOV3_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrCloseFSXFOV3.Tick
        ' Disabled before the tool is closed, so each enable gives exactly one kill pass.
        tmrCloseFSXFOV3.Enabled = False
        DoCloseFSXFOV3()
    End Sub

    ''' <summary>
    ''' Kills every running process named fsxfov3; if none is running the loop does nothing.
    ''' </summary>
    Public Sub DoCloseFSXFOV3()
        For Each FOVTool As Process In Process.GetProcessesByName("fsxfov3")
            FOVTool.Kill()
        Next
    End Sub

    ''' <summary>
    ''' Moves FSX onto the chosen monitor, picks the split layout, copies the matching ini over
    ''' fsxFOV.ini and runs fsxfov3.exe. It then sets the click points and screen edges used to
    ''' select views, builds and loads the Current3D flight, and sets On3D. A path permission
    ''' failure at any step jumps to PathAccessException, so the remaining steps do not run.
    ''' </summary>
    Public Sub StartCapture()
        Dim i As Integer
        Dim Nhigh As String
        Dim Nlow As String
        Dim Ncenter As Single
        Dim Top As Integer

        Try
            ' When none of the first three monitor buttons is checked, monitor 3 is used.
            If opt3DScn0.Checked Then
                DestScn = 0
            ElseIf opt3DScn1.Checked Then
                DestScn = 1
            ElseIf opt3DScn2.Checked Then
                DestScn = 2
            Else
                DestScn = 3
            End If

            ' hwndFSX is looked up by caption only when it is still empty, so a handle found at
            ' load is reused.
            If hwndFSX = Nothing Then hwndFSX = FindWindowByCaption(Nothing, "Microsoft Flight Simulator X")
            Call AppActivate("Microsoft Flight Simulator X")
            ' The window is placed at the monitor's left edge and top 0, at the monitor's full
            ' size. Show command 3 then maximizes it.
            Call MoveWindow(hwndFSX, DisplayScr(DestScn).Bounds.Left, 0, DisplayScr(DestScn).Bounds.Width, DisplayScr(DestScn).Bounds.Height, True)
            ShowWindow(hwndFSX, 3)

            ' GetHandles runs only until the render child has been found once, and it also sets
            ' WindowBarHeight for the top-bottom layout.
            If ChildWindowFound = False Then GetHandles()

            If optSBS.Checked Then
                Mode3D = 0
            ElseIf optTBWin.Checked Then
                Mode3D = 1
            Else
                Mode3D = 2
            End If

            Select Case Mode3D
                Case 0  'sbs
                    ' Side by side: both views are 6144 units tall, with the left view at x 0 and
                    ' the right view at x 4096, each 4096 wide. Each click point sits at a quarter
                    ' of its half's width and three quarters of the screen height.
                    UniCoordStr_Left = "ScreenUniCoords=0, 0, 4096, 6144"
                    UniCoordStr_Right = "ScreenUniCoords=4096, 0, 4096, 6144"

                    'reset default click points
                    ViewPointL.X = DisplayScr(DestScn).Bounds.Left + (DisplayScr(DestScn).Bounds.Width / 4)
                    ViewPointL.Y = DisplayScr(DestScn).Bounds.Top + (DisplayScr(DestScn).Bounds.Height * 3 / 4)

                    ViewPointR.X = DisplayScr(DestScn).Bounds.Left + (DisplayScr(DestScn).Bounds.Width * 3 / 4)
                    ViewPointR.Y = DisplayScr(DestScn).Bounds.Top + (DisplayScr(DestScn).Bounds.Height * 3 / 4)

                    System.IO.File.Copy(RunPath & "\SBS_fsxFOV.ini", RunPath & "\fsxFOV.ini", True)
                    Shell(RunPath & "\fsxfov3.exe")
                    tmrCloseFSXFOV3.Enabled = True

                Case 1
                    ' A zero bar height means it was never measured, so 21 pixels is assumed.
                    If WindowBarHeight = Nothing Then WindowBarHeight = 21
                    i = DisplayScr(DestScn).Bounds.Height - WindowBarHeight

                    ' Ncenter is the bar height in 6144-unit terms, and the two views share what
                    ' is left. For example, on a 1080-pixel screen with a 21-pixel bar, i is 1059
                    ' and Ncenter is about 121.84. Top becomes 3011, so the views are
                    ' 0,0,8192,3011 and 0,3133,8192,3011.
                    Ncenter = ((WindowBarHeight / i) * 6144)
                    Top = (6144 - Ncenter) / 2

                    Nhigh = Math.Round(CDec(Top), 0)
                    Nlow = Math.Round(Top + Ncenter, 0)

                    UniCoordStr_Left = "ScreenUniCoords=0, 0, 8192, " & Nhigh
                    UniCoordStr_Right = "ScreenUniCoords=0, " & Nlow & ", 8192, " & Nhigh

                    ' Both click points share one x at a quarter width. The left view is clicked
                    ' at a quarter height and the right view at three quarters.
                    ViewPointL.X = DisplayScr(DestScn).Bounds.Left + (DisplayScr(DestScn).Bounds.Width / 4)
                    ViewPointL.Y = DisplayScr(DestScn).Bounds.Top + (DisplayScr(DestScn).Bounds.Height * 1 / 4)

                    ViewPointR.X = DisplayScr(DestScn).Bounds.Left + (DisplayScr(DestScn).Bounds.Width / 4)
                    ViewPointR.Y = DisplayScr(DestScn).Bounds.Top + (DisplayScr(DestScn).Bounds.Height * 3 / 4)

                    System.IO.File.Copy(RunPath & "\TB_fsxFOV.ini", RunPath & "\fsxFOV.ini", True)
                    Shell(RunPath & "\fsxfov3.exe")
                    tmrCloseFSXFOV3.Enabled = True

                Case 2  'full
                    ' Full top-bottom: two 3072-unit bands with no gap for a window bar. It uses
                    ' the same ini preset as the windowed layout.
                    UniCoordStr_Left = "ScreenUniCoords=0, 0, 8192, 3072"
                    UniCoordStr_Right = "ScreenUniCoords=0, 3072, 8192, 3072"

                    'reset default click points
                    ViewPointL.X = DisplayScr(DestScn).Bounds.Left + (DisplayScr(DestScn).Bounds.Width / 4)
                    ViewPointL.Y = DisplayScr(DestScn).Bounds.Top + (DisplayScr(DestScn).Bounds.Height * 1 / 4)

                    ViewPointR.X = DisplayScr(DestScn).Bounds.Left + (DisplayScr(DestScn).Bounds.Width / 4)
                    ViewPointR.Y = DisplayScr(DestScn).Bounds.Top + (DisplayScr(DestScn).Bounds.Height * 3 / 4)

                    System.IO.File.Copy(RunPath & "\TB_fsxFOV.ini", RunPath & "\fsxFOV.ini", True)
                    Shell(RunPath & "\fsxfov3.exe")
                    tmrCloseFSXFOV3.Enabled = True
            End Select

            sLeft = DisplayScr(DestScn).Bounds.Left
            ' Bounds.Right is one past the last pixel column, so 1 is subtracted to get the
            ' rightmost pixel on the monitor.
            sRight = DisplayScr(DestScn).Bounds.Right - 1

            ' Horizontal lines at three quarters and a quarter of the monitor height. They match
            ' the y values of the click points above.
            bQuarter = DisplayScr(DestScn).Bounds.Top + (DisplayScr(DestScn).Bounds.Height * 3 / 4)
            tQuarter = DisplayScr(DestScn).Bounds.Top + (DisplayScr(DestScn).Bounds.Height * 1 / 4)

            For i = 0 To 4  'this ordering is vital
                ' User cameras 0 to 4 become the current cameras before BuildFLT runs and before
                ' the flight is loaded.
                Cam_Current(i) = Cam_User(i)
            Next

            BuildFLT()

            fsx_simconnect.FlightLoad(RunPath & "\Current3D")   'load the flight that was saved earlier
            On3D = True

        Catch ex As UnauthorizedAccessException
            PathAccessException()
        End Try
    End Sub

    ''' <summary>
    ''' Finds the FSX render child: the last FS98CHILD child window that has no window text.
    ''' WindowBarHeight is taken as that child's screen top minus one.
    ''' </summary>
    Public Sub GetHandles()

        Dim i As Integer
        Dim Rectangle As RECT
        Dim hWndChildRect As RECT
        Dim bRetVal As Boolean

        Dim Children() As IntPtr = NativeMethods.GetChildWindows(hwndFSX)
        bRetVal = GetWindowRect(hwndFSX, hWndChildRect)


        Children = NativeMethods.GetChildWindows(hwndFSX)

        For i = 0 To UBound(Children)
            ' GetClassName and GetWindowText fill a 255-character buffer and return the real
            ' length. The text is cut to that length before it is compared.
            Dim ClassName As String = Space(255)
            Dim length As Long = GetClassName(Children(i), ClassName, 255)

            If length > 0 Then
                ClassName = ClassName.Substring(0, length)
                If ClassName = "FS98CHILD" Then

                    Dim windowText As String = Space(255)
                    length = GetWindowText(Children(i), windowText, 255)

                    If length = 0 Then  'no text so must be my window .. panel is either hidden or doesn't exist
                        bRetVal = GetWindowRect(Children(i), Rectangle)
                        ChildWindowFound = True
                        WindowBarHeight = Rectangle.Top - 1
                    End If
                End If
            End If
        Next i

        ' If no matching child is found, or its top gives zero, the 21-pixel default is used.
        If WindowBarHeight = Nothing Then WindowBarHeight = 21

    End Sub

    ''' <summary>
    ''' Copies the system monitors into DisplayScr and sorts them left to right by Bounds.Left. It
    ''' then shows the size and left edge of up to four monitors and reveals their option buttons.
    ''' </summary>
    Public Sub WhatScreens()
        Dim I As Integer
        Dim S As String

        For I = 0 To UBound(Screen.AllScreens)
            DisplayScr(I) = Screen.AllScreens(I)
        Next

        Dim Changed As Boolean
        ' Bubble sort that repeats until a full pass makes no swap, using DisplayScr(4) as the
        ' swap slot. For example, monitors with Left values 1920 and 0 end up in the order 0,
        ' 1920.
        Do
            Changed = False
            For I = 0 To UBound(Screen.AllScreens) - 1
                If DisplayScr(I + 1).Bounds.Left < DisplayScr(I).Bounds.Left Then
                    DisplayScr(4) = DisplayScr(I)
                    DisplayScr(I) = DisplayScr(I + 1)
                    DisplayScr(I + 1) = DisplayScr(4)
                    Changed = True
                End If
            Next I
        Loop While Changed = True
        For I = 0 To UBound(Screen.AllScreens)
            S = DisplayScr(I).Bounds.Width & vbCrLf & "x" & vbCrLf & DisplayScr(I).Bounds.Height
            Select Case I
                Case 0
                    Screen0.Text = S
                    opt3DScn0.Visible = True
                    ' With only one monitor, it is selected automatically.
                    If UBound(Screen.AllScreens) = 0 Then opt3DScn0.Checked = True
                    scnLeft0.Text = DisplayScr(I).Bounds.Left
                Case 1
                    Screen1.Text = S
                    opt3DScn1.Visible = True
                    ScnLeft1.Text = DisplayScr(I).Bounds.Left
                Case 2
                    Screen2.Text = S
                    opt3DScn2.Visible = True
                    scnLeft2.Text = DisplayScr(I).Bounds.Left
                Case 3
                    Screen3.Text = S
                    opt3DScn3.Visible = True
                    scnLeft3.Text = DisplayScr(I).Bounds.Left
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Removes the FSX menu entries, disposes SimConnect, and restores the standard FOV preset
    ''' before exit. Any exception is swallowed so the form still closes.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try

            If Not (fsx_simconnect Is Nothing) Then
                fsx_simconnect.MenuDeleteItem(EVENT_ID.Menu_MAINMENU)
                fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubSTART)
                fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubSTOP)
                fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubLINKINGOFF)
                fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubLINKINGON)
                fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubSELECTRIGHT)
                fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubSELECTLEFT)
                fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubRESETCURRENT)
                fsx_simconnect.Dispose()
                fsx_simconnect = Nothing
            End If
            System.IO.File.Copy(RunPath & "\Standard_FSXFOV.ini", RunPath & "\fsxFOV.ini", True)
            Shell(RunPath & "\fsxfov3.exe")
            DoCloseFSXFOV3()
            ' Gives fsxfov3.exe and FSX a second before the process ends.
            Threading.Thread.Sleep(1000)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts minimized with SettingUp raised. TestPathAccess runs first so that permission
    ''' problems show up before any other file is read.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.WindowState = FormWindowState.Minimized
        SettingUp = True
        RunPath = Application.StartupPath


        'vb.net seems to strip last slash off runpath ? versions differ
        'and in the past I seem to have coded to allow for this
        'so check for last backslash and if it exists, get rid of it
        If RunPath.Substring(Len(RunPath) - 1, 1) = "\" Then
            ' Removing a trailing backslash lets every later path be built as RunPath & "\name".
            RunPath = RunPath.Substring(0, Len(RunPath) - 1)
        End If

        TestPathAccess()

        LoadPref()   'this needs to stay at the start BEFORE everything else but AFTER runpath variable is populated
        ReadCameras()

        SetUpGrid()
        ReadACcfg()
        WhatScreens()
        hwndFSX = FindWindowByCaption(Nothing, "Microsoft Flight Simulator X")
        ' The FSX handle may still be empty here if the simulator is not running; StartCapture
        ' looks it up again.
        UpdateClickCoords()

        ' The form handle is passed in so SimConnect messages reach this window.
        connectfsx(Me.Handle)
        tabMain.SelectedTab = tabMain.TabPages(1)

    End Sub

    ''' <summary>
    ''' Warns if fsxfov3.exe is missing; choosing OK exits and Cancel carries on. The ini copy that
    ''' follows also tests whether the folder can be written.
    ''' </summary>
    Public Sub TestPathAccess()

        'test write to path and die here with information on how to recover if not possible otherwise expect strange errors later

        Try

            If System.IO.File.Exists(RunPath & "\fsxfov3.exe") = False Then
                Me.Activate()
                Me.WindowState = FormWindowState.Normal
                Dim result = MsgBox("FSXFOV.exe not found in directory : " & vbCrLf & vbCrLf & RunPath & vbCrLf & vbCrLf & "Ensure that your Anti Virus program has not removed the FSXFOV3.exe utility. Norton for example is overly paranoid about utilities that don't have a billion users." & vbCrLf & vbCrLf & "Click OK to close this utility or Cancel to continue although you will need to restore FSXFOV3.exe before selecting 'Start 3D'", vbOKCancel, "Missing FSXFOV3.exe")
                If result = vbOK Then
                    Application.Exit()
                End If
            End If

            ' Writing fsxFOV.ini here makes an access failure appear at startup, routed to
            ' PathAccessException.
            System.IO.File.Copy(RunPath & "\Standard_FSXFOV.ini", RunPath & "\fsxFOV.ini", True)
        Catch ex As UnauthorizedAccessException
            PathAccessException()
        End Try
    End Sub

    ''' <summary>
    ''' Brings the form forward and explains the permission problem. OK calls Application.Exit;
    ''' Cancel returns to the caller.
    ''' </summary>
    Public Sub PathAccessException()

        Me.Activate()
        Me.WindowState = FormWindowState.Normal
        Dim result = MsgBox("You don't appear to have Full Access Permissions to : " & vbCrLf & RunPath & vbCrLf & vbCrLf & "Move the FSXNative3D directory to a location where you have full access rights such as a sub directory of My Documents, and amend your exe.xml file to point to that new location." & vbCrLf & vbCrLf & "Click OK to close this utility or Cancel to continue although FSX Native 3D is unlikely to function", vbOKCancel, "Directory Permissions Error")
        If result = vbOK Then
            Application.Exit()
        End If

    End Sub



    ''' <summary>
    ''' Works as a toggle. When connected, it removes the same menu items as closing does, disposes
    ''' the connection and marks the button and click label tomato red. Otherwise it reconnects.
    ''' </summary>
    Private Sub ConnectSimconnect_Click(sender As System.Object, e As System.EventArgs) Handles ConnectSimconnect.Click
        'disconnect and/or reconnect
        If Not (fsx_simconnect Is Nothing) Then
            fsx_simconnect.MenuDeleteItem(EVENT_ID.Menu_MAINMENU)
            fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubSTART)
            fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubSTOP)
            fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubLINKINGOFF)
            fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubLINKINGON)
            fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubSELECTRIGHT)
            fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubSELECTLEFT)
            fsx_simconnect.MenuDeleteSubItem(EVENT_ID.Menu_MAINMENU, EVENT_ID.Menu_SubRESETCURRENT)
            fsx_simconnect.Dispose()
            fsx_simconnect = Nothing
            ConnectSimconnect.Text = "Simconnect Disconnected"
            ConnectSimconnect.BackColor = Color.Tomato
            lblClick.BackColor = Color.Tomato
        Else
            connectfsx(Me.Handle)
        End If

    End Sub

    ''' <summary>
    ''' Sends the linking set event, then the toggle event. In click mode the left and right views
    ''' are selected after each event, wrapped in OriginalPos(False) and OriginalPos(True).
    ''' Otherwise the view is tabbed with TabViews(3) after each event, and SelectMain follows when
    ''' head tracking is checked.
    ''' </summary>
    Public Sub SafeLink()

        If optSelectByClick.Checked = True Then
            OriginalPos(False)
            SimCon(EVENT_ID.EVENT_LinkingSet, False)
            SelectLeft()
            SelectRight()

            SimCon(EVENT_ID.EVENT_LinkingToggle, False)
            SelectLeft()
            SelectRight()
            OriginalPos(True)

        Else

            SimCon(EVENT_ID.EVENT_LinkingSet, False)
            TabViews(3)
            SimCon(EVENT_ID.EVENT_LinkingToggle, False)
            TabViews(3)
            If chkUsingHeadTracking.CheckState = CheckState.Checked Then SelectMain()

        End If
    End Sub

    ''' <summary>
    ''' Sends the linking set event once and then two toggle events, in that order. StopCapture
    ''' calls it before restoring the standard preset.
    ''' </summary>
    Public Sub LinkOff()
        SimCon(EVENT_ID.EVENT_LinkingSet, False)
        SimCon(EVENT_ID.EVENT_LinkingToggle, False)
        SimCon(EVENT_ID.EVENT_LinkingToggle, False)
    End Sub

#End Region


End Class
