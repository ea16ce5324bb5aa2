' Drives the simulator over SimConnect so that a view or zoom change reaches both eye views of the
' 3D setup. connectfsx opens the link, maps client events to simulator events, builds the in-sim
' menu and subscribes to system events. Replies arrive as a window message that DefWndProc passes
' to ReceiveMessage, which raises the OnRecv handlers. OnRecvEvent routes menu picks and, in 3D,
' camera and zoom changes to SafeView, SafeZoomIn and SafeZoomOut, which repeat the change in each
' view by mouse clicks at ViewPointL and ViewPointR or by cycling views with Ctrl+Tab. Every wait
' goes through DelayFor, which pumps messages, so handlers can run again mid-sequence;
' ViewChangeInProgress and ZoomingInProgress keep those re-entries from starting new sequences.
#Region "usings"
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms.Form

Imports System.Drawing.Imaging
Imports Microsoft.FlightSimulator.SimConnect
#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Declares"
    ''' <summary>
    ''' Applies the camera event CamEnum to the eye views, with view linking toggled off before and
    ''' back after. In click mode the cursor is saved, both views are clicked, and the camera is
    ''' sent once with the right view selected and once with the left, before the cursor is put
    ''' back. In tab mode the camera is sent three times, with Ctrl+Tab presses moving between
    ''' sends.
    ''' </summary>
    Public Sub SafeView(ByVal CamEnum As System.Enum)
        If (optSelectByClick.Checked = True) Then
            ' AppActivate raises an error when no window has this title, so the sequence stops
            ' before any click or key is sent.
            AppActivate("Microsoft Flight Simulator X")
            ' The click points are recomputed from the current window rectangle, so a moved or
            ' resized simulator window is still clicked in the right places.
            UpdateClickCoords()
            ' Pairs with OriginalPos(True) at the end; the saved point lives in OriginalPos's
            ' static locals, which every caller shares.
            OriginalPos(False)
            ' The two LinkingToggle sends bracket the change, so linking ends as it began as long
            ' as both reach the simulator.
            SimCon(frmMain.EVENT_ID.EVENT_LinkingToggle, False)
            ' Clicking left then right leaves the right view selected for the first camera send.
            SelectLeft()
            SelectRight()
            SimCon(CamEnum, True)
            ' Selecting the left view afterwards lets the second send give it the same camera.
            SelectLeft()
            SimCon(CamEnum, True)
            SimCon(frmMain.EVENT_ID.EVENT_LinkingToggle, False)
            SelectLeft()
            SelectRight()
            OriginalPos(True)
        Else
            AppActivate("Microsoft Flight Simulator X")
            SimCon(frmMain.EVENT_ID.EVENT_LinkingToggle, False)
            ' Three Ctrl+Tab presses, each followed by a 200 ms wait scaled by DelayFactor, before
            ' the first camera send.
            TabViews(3)
            SimCon(CamEnum, True)
            DelayFor(200)
            ' One Ctrl+Tab between consecutive camera sends, so each send goes to the view that
            ' has focus at that moment.
            SendKeys.SendWait("^{TAB}")
            DelayFor(200)
            SimCon(CamEnum, True)
            DelayFor(200)
            SendKeys.SendWait("^{TAB}")
            DelayFor(200)
            SimCon(CamEnum, True)
            DelayFor(200)
            SimCon(frmMain.EVENT_ID.EVENT_LinkingToggle, False)
            ' With the three presses before and the two between sends, eight Ctrl+Tab presses are
            ' sent in all in tab mode.
            TabViews(3)
            ' SelectMain runs only when head tracking is checked.
            If (chkUsingHeadTracking.CheckState = CheckState.Checked) Then
                SelectMain()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Zooms both eye views in: in click mode one ZOOM_IN per view after clicking it, in tab mode
    ''' three sends separated by Ctrl+Tab. ZoomingInProgress is set for the whole sequence so zoom
    ''' events pumped in during its waits start nothing; it is cleared only if the sequence finishes
    ''' without an exception.
    ''' </summary>
    Public Sub SafeZoomIn()
        ZoomingInProgress = True
        If (optSelectByClick.Checked = True) Then
            AppActivate("Microsoft Flight Simulator X")
            UpdateClickCoords()
            OriginalPos(False)
            SelectLeft()
            SimCon(frmMain.EVENT_ID.EVENT_ZoomIn, True)
            ' Unlike SafeView, the left view gets the zoom first and the right view second, and
            ' linking is not toggled.
            SelectRight()
            SimCon(frmMain.EVENT_ID.EVENT_ZoomIn, True)
            OriginalPos(True)
        Else
            AppActivate("Microsoft Flight Simulator X")
            SimCon(frmMain.EVENT_ID.EVENT_ZoomIn, True)
            DelayFor(200)
            SendKeys.SendWait("^{TAB}")
            DelayFor(200)
            SimCon(frmMain.EVENT_ID.EVENT_ZoomIn, True)
            DelayFor(200)
            SendKeys.SendWait("^{TAB}")
            DelayFor(200)
            SimCon(frmMain.EVENT_ID.EVENT_ZoomIn, True)
            DelayFor(200)
            ' Tab mode sends three Ctrl+Tab presses in all, one after each zoom, where SafeView
            ' sends eight.
            SendKeys.SendWait("^{TAB}")
            If (chkUsingHeadTracking.CheckState = CheckState.Checked) Then
                SelectMain()
            End If
        End If
        ZoomingInProgress = False
    End Sub

    ''' <summary>
    ''' Mirrors SafeZoomIn step for step with ZOOM_OUT, so a change to the steps of one normally
    ''' needs making in the other too.
    ''' </summary>
    Public Sub SafeZoomOut()
        ZoomingInProgress = True
        If (optSelectByClick.Checked = True) Then
            AppActivate("Microsoft Flight Simulator X")
            UpdateClickCoords()
            OriginalPos(False)
            SelectLeft()
            SimCon(frmMain.EVENT_ID.EVENT_ZoomOut, True)
            SelectRight()
            SimCon(frmMain.EVENT_ID.EVENT_ZoomOut, True)
            OriginalPos(True)
        Else
            AppActivate("Microsoft Flight Simulator X")
            SimCon(frmMain.EVENT_ID.EVENT_ZoomOut, True)
            DelayFor(200)
            SendKeys.SendWait("^{TAB}")
            DelayFor(200)
            SimCon(frmMain.EVENT_ID.EVENT_ZoomOut, True)
            DelayFor(200)
            SendKeys.SendWait("^{TAB}")
            DelayFor(200)
            SimCon(frmMain.EVENT_ID.EVENT_ZoomOut, True)
            DelayFor(200)
            SendKeys.SendWait("^{TAB}")
            If (chkUsingHeadTracking.CheckState = CheckState.Checked) Then
                SelectMain()
            End If
        End If
        ZoomingInProgress = False
    End Sub

    ''' <summary>
    ''' Sends ViewCount Ctrl+Tab presses to the active window, each followed by a 200 ms scaled
    ''' wait; a ViewCount of zero or less sends nothing. With 3 and DelayFactor 100 this takes about
    ''' 600 ms.
    ''' </summary>
    Public Sub TabViews(ByVal ViewCount As Integer)
        Dim i As Integer

        For i = 1 To ViewCount
            SendKeys.SendWait("^{TAB}")
            DelayFor(200)
        Next
    End Sub

    ''' <summary>
    ''' Sets the click points of SelectLeft and SelectRight from the simulator window's rectangle, at
    ''' the fractions StartCapture uses on the screen. Without a simulator window they stay as they are.
    ''' </summary>
    Public Sub UpdateClickCoords()
        Dim FSXRect As RECT
        ' Comparing the IntPtr with Nothing tests it against IntPtr.Zero.
        If hwndFSX = Nothing OrElse GetWindowRect(hwndFSX, FSXRect) = False Then Exit Sub
        Dim Width As Integer = FSXRect.Right - FSXRect.Left
        Dim Height As Integer = FSXRect.Bottom - FSXRect.Top
        ' The / operator yields a Double, which is rounded to an Integer when passed to Point. For
        ' a window from (0,0) to (1920,1080), Mode3D 0 gives L (480, 810) and R (1440, 810), the
        ' left and right halves at three quarters height; any other Mode3D gives L (480, 270) and
        ' R (480, 810), the top and bottom halves of the left quarter column.
        If Mode3D = 0 Then
            ViewPointL = New Point(FSXRect.Left + Width / 4, FSXRect.Top + Height * 3 / 4)
            ViewPointR = New Point(FSXRect.Left + Width * 3 / 4, FSXRect.Top + Height * 3 / 4)
        Else
            ViewPointL = New Point(FSXRect.Left + Width / 4, FSXRect.Top + Height / 4)
            ViewPointR = New Point(FSXRect.Left + Width / 4, FSXRect.Top + Height * 3 / 4)
        End If
    End Sub

    ''' <summary>
    ''' Sends EventID to the simulator for the user aircraft. With WaitAfter the simulator is given
    ''' time to act on it before the caller clicks or sends keys again.
    ''' </summary>
    Public Sub SimCon(ByVal EventID As System.Enum, ByVal WaitAfter As Boolean)
        ' Data is 0 and the group argument carries HIGHEST as a priority, which
        ' GROUPID_IS_PRIORITY marks it as. The call does not wait for the simulator; a grouped
        ' event sent here can come back through OnRecvEvent during a later DelayFor.
        fsx_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, EventID, 0, SIMCONNECT_GROUP_PRIORITY.HIGHEST, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
        If WaitAfter Then DelayFor(200)
    End Sub

    ''' <summary>
    ''' Waits Milliseconds scaled by DelayFactor (a percentage), handling the program's messages
    ''' meanwhile, so SimConnect messages and keys are processed during the wait.
    ''' </summary>
    Public Sub DelayFor(ByVal Milliseconds As Integer)
        ' The bound is Milliseconds * DelayFactor / 100 in Double arithmetic: 200 with DelayFactor
        ' 150 waits about 300 ms, with 50 about 100 ms, and a zero or negative product returns at
        ' once. Each pass pumps messages, so DefWndProc, the SimConnect handlers, timers and
        ' clicks can run inside any wait; the 10 ms sleep makes the wait overshoot by up to about
        ' one sleep.
        Dim Waited As Stopwatch = Stopwatch.StartNew()
        Do While Waited.ElapsedMilliseconds < Milliseconds * DelayFactor / 100
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Clicks the left eye view with a press and release in one mouse_event call (&amp;H2 Or
    ''' &amp;H4 is 6). The cursor is moved first because mouse_event without a move flag clicks
    ''' where the cursor already is and does not use dx and dy as a position. The 800 ms scaled wait
    ''' gives the simulator time to act on the click before the next event.
    ''' </summary>
    Public Sub SelectLeft()
        ' Call the Windows API mouse_event() to simulate the mouse left click
        Dim MOUSEEVENTF_LEFTDOWNUP As Integer = &H2 Or &H4
        Cursor.Position = ViewPointL
        mouse_event(MOUSEEVENTF_LEFTDOWNUP, Cursor.Position.X, Cursor.Position.Y, 0, 0)
        DelayFor(800)
    End Sub
    ''' <summary>
    ''' Same click as SelectLeft, at ViewPointR.
    ''' </summary>
    Public Sub SelectRight()
        ' Call the Windows API mouse_event() to simulate the mouse left click
        Dim MOUSEEVENTF_LEFTDOWNUP As Integer = &H2 Or &H4
        Cursor.Position = ViewPointR
        mouse_event(MOUSEEVENTF_LEFTDOWNUP, Cursor.Position.X, Cursor.Position.Y, 0, 0)
        DelayFor(800)
    End Sub

    ''' <summary>
    ''' Saves (Returning False) or restores (Returning True) the cursor position in static locals
    ''' that keep their values across calls and are shared by every caller. A restore before any
    ''' save moves the cursor to (0, 0), and a second save overwrites the first, so saves and
    ''' restores must alternate.
    ''' </summary>
    Public Sub OriginalPos(ByVal Returning As Boolean)
        Static OriginalPointX As Integer
        Static OriginalPointY As Integer

        If Returning = False Then
            OriginalPointX = Cursor.Position.X
            OriginalPointY = Cursor.Position.Y
        Else
            Cursor.Position = New Point(OriginalPointX, OriginalPointY)
        End If

    End Sub

#Region "Private Subs"

    ''' <summary>
    ''' Nothing while disconnected: connectfsx sets it, and a quit or a failed connect disposes and
    ''' clears it. DefWndProc checks it for Nothing; SimCon uses it directly.
    ''' </summary>
    Public fsx_simconnect As Microsoft.FlightSimulator.SimConnect.SimConnect     ' use this line for FSX
    ''' <summary>
    ''' WM_USER + 2; passed to the SimConnect constructor as the message it posts to this form's
    ''' window, and matched in DefWndProc.
    ''' </summary>
    Private Const WM_USER_SIMCONNECT As Integer = &H402

    ''' <summary>
    ''' Screen points that SelectLeft and SelectRight click; both are (0, 0) until first set.
    ''' </summary>
    Public ViewPointL As Point
    Public ViewPointR As Point

    ''' <summary>
    ''' connectfsx maps EVENT_ViewMode to the simulator event named by this string, so the value at
    ''' connect time is the one used until the next connect.
    ''' </summary>
    Public Previous3DViewStr As String

    ''' <summary>
    ''' While set, OnRecvEvent ignores incoming ZOOM_IN and ZOOM_OUT events; it stays set after a
    ''' zoom sequence until tmrZoomReset fires.
    ''' </summary>
    Public ZoomingInProgress As Boolean

    ''' <summary>
    ''' Of these Win32 declarations, this file calls mouse_event and GetWindowRect.
    ''' </summary>
    Private Declare Ansi Sub mouse_event Lib "user32.dll" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal cButtons As Integer, ByVal dwExtraInfo As Integer)
    Private Declare Ansi Function FindWindowByCaption Lib "user32.dll" Alias "FindWindowA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Private Declare Ansi Function MoveWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Boolean
    Private Declare Ansi Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    ''' <summary>
    ''' Fills lpRect with the window's outer edges in screen coordinates; UpdateClickCoords returns
    ''' early when it reports failure.
    ''' </summary>
    Private Declare Ansi Function GetWindowRect Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
    Private Declare Ansi Function GetClassName Lib "user32.dll" Alias "GetClassNameA" (ByVal hWnd As IntPtr, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Private Declare Ansi Function GetWindowText Lib "user32.dll" Alias "GetWindowTextA" (ByVal hWnd As IntPtr, ByVal lpString As String, ByVal cch As Integer) As Integer
    Private Declare Ansi Function GetWindowDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
    Private Declare Ansi Function ReleaseDC Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    Private Declare Ansi Function GetPixel Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal nXPos As Integer, ByVal nYPos As Integer) As UInteger

    ''' <summary>
    ''' The simulator's main window, found by its title; IntPtr.Zero until it is found.
    ''' </summary>
    Public hwndFSX As IntPtr
    Public WindowBarHeight As Integer
    Public ChildWindowFound As Boolean
    ''' <summary>
    ''' Screens 0 to 3 from left to right; slot 4 is WhatScreens' swap temporary.
    ''' </summary>
    Public DisplayScr(4) As Screen

    ''' <summary>
    ''' The SimConnect message is consumed here and not passed to the base procedure; ReceiveMessage
    ''' reads what is waiting and raises the OnRecv handlers on this thread. The Nothing check drops
    ''' messages that arrive after the link has been disposed.
    ''' </summary>
    Protected Overrides Sub DefWndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_USER_SIMCONNECT Then
            If fsx_simconnect IsNot Nothing Then
                fsx_simconnect.ReceiveMessage()
            End If
        Else
            MyBase.DefWndProc(m)
        End If
    End Sub

    ''' <summary>
    ''' Opens the link once; while fsx_simconnect is set, further calls do nothing. Every event
    ''' OnRecvEvent switches on is mapped, grouped, added as a menu item or subscribed here.
    ''' </summary>
    Public Sub connectfsx(ByVal hwnd As IntPtr)

        ' Create an object to use for SimConnect

        If (fsx_simconnect Is Nothing) Then
            ' Try to connect to FSX
            Try
                ' Defines application name, window handle, message to process, event handler thread, and config index 
                fsx_simconnect = New Microsoft.FlightSimulator.SimConnect.SimConnect("FSX-Connect2", hwnd, WM_USER_SIMCONNECT, Nothing, 0)

                ' Hook up control messages 
                AddHandler fsx_simconnect.OnRecvOpen, New SimConnect.RecvOpenEventHandler(AddressOf simconnect_OnRecvOpen)
                AddHandler fsx_simconnect.OnRecvQuit, New SimConnect.RecvQuitEventHandler(AddressOf simconnect_OnRecvQuit)
                AddHandler fsx_simconnect.OnRecvEvent, New SimConnect.RecvEventEventHandler(AddressOf simconnect_OnRecvEvent)
                ' simconnect_OnRecvLoad receives the filename-carrying events, which here come
                ' from the FlightLoaded subscription below.
                AddHandler fsx_simconnect.OnRecvEventFilename, AddressOf simconnect_OnRecvLoad  ' Receive event when a flight / FSSF loads
                AddHandler fsx_simconnect.OnRecvException, New SimConnect.RecvExceptionEventHandler(AddressOf simconnect_OnRecvException)

                ' Map an event to a client defined ID

                '   Seat preset cameras
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Cam_3DVC, "VIEW_CAMERA_SELECT_9")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Cam_3DSpot, "VIEW_CAMERA_SELECT_8")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Cam_3DLockedSpot, "VIEW_CAMERA_SELECT_7")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Cam_3DTower, "VIEW_CAMERA_SELECT_6")

                '   Zoom
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_ZoomIn, "ZOOM_IN")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_ZoomOut, "ZOOM_OUT")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_ZoomInFine, "ZOOM_IN_FINE")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_ZoomOutFine, "ZOOM_OUT_FINE")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_ZoomPlus, "ZOOM_PLUS")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_ZoomMinus, "ZOOM_MINUS")

                '   Preset views
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_NextSubView, "NEXT_SUB_VIEW")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PrevSubView, "PREV_SUB_VIEW")

                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_ViewForward, "VIEW_FORWARD")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_ViewRear, "VIEW_REAR")

                '   Pan
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanUp, "PAN_UP")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanDown, "PAN_DOWN")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanLeftUp, "PAN_LEFT_UP")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanLeftDown, "PAN_LEFT_DOWN")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanRightUp, "PAN_RIGHT_UP")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanRightDown, "PAN_RIGHT_DOWN")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanTiltLeft, "PAN_TILT_LEFT")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanTiltRight, "PAN_TILT_RIGHT")

                ' The simulator event name is taken from Previous3DViewStr at this moment.
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_ViewMode, Previous3DViewStr)

                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_EyePointLeft, "EYEPOINT_LEFT")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_EyePointRight, "EYEPOINT_RIGHT")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_EyePointReset, "EYEPOINT_RESET")

                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_LinkingSet, "VIEW_LINKING_SET")
                ' LinkingToggle is the event SafeView sends in pairs around a camera change.
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_LinkingToggle, "VIEW_LINKING_TOGGLE")

                '   Core reset features
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_ViewReset, "VIEW_RESET")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanLeft, "PAN_LEFT")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanRight, "PAN_RIGHT")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.EVENT_PanReset, "PAN_RESET")

                '   Menu events
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubSTART, "")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubSTOP, "")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubSHOW, "")

                '   Linking
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubLINKINGOFF, "")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubLINKINGON, "")

                '   Not 3D
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubSELECTRIGHT, "")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubSELECTLEFT, "")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubZOOMRIGHTIN, "")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubZOOMRIGHTOUT, "")

                '   Resets - zero the current perspective only 
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubRESETCURRENT, "")
                fsx_simconnect.MapClientEventToSimEvent(EVENT_ID.Menu_SubQUICKVCRESET, "")

                ' The 'Notified Group' contains the camera, zoom, view and pan events
                ' The 'Menu Group' contains the menu system events
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.Cam_3DVC, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.Cam_3DSpot, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.Cam_3DLockedSpot, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.Cam_3DTower, True)

                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_ZoomIn, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_ZoomOut, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_ZoomInFine, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_ZoomOutFine, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_ZoomPlus, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_ZoomMinus, True)

                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_NextSubView, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_PrevSubView, True)

                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_ViewForward, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_ViewRear, True)

                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_PanUp, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_PanDown, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_PanLeftUp, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_PanLeftDown, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_PanRightUp, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_PanRightDown, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_PanTiltLeft, True)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_PanTiltRight, True)

                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.NotifiedGroup, EVENT_ID.EVENT_ViewMode, True)

                ' Menu IDs go to MenuGroup with maskable False.
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_MAINMENU, False)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubSTART, False)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubSTOP, False)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubSHOW, False)

                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubLINKINGOFF, False)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubLINKINGON, False)

                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubSELECTRIGHT, False)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubSELECTLEFT, False)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubZOOMRIGHTIN, False)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubZOOMRIGHTOUT, False)

                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubRESETCURRENT, False)
                fsx_simconnect.AddClientEventToNotificationGroup(InputGroupID.MenuGroup, EVENT_ID.Menu_SubQUICKVCRESET, False)

                ' One top-level menu whose submenu items raise the Menu_Sub IDs; their order here
                ' is the order shown in the simulator.
                fsx_simconnect.MenuAddItem("FSX Native 3D", EVENT_ID.Menu_MAINMENU, 1)

                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Start 3D", EVENT_ID.Menu_SubSTART, 0)
                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Stop 3D", EVENT_ID.Menu_SubSTOP, 0)
                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Show 3D Window", EVENT_ID.Menu_SubSHOW, 0)
                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Linking Off", EVENT_ID.Menu_SubLINKINGOFF, 0)
                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Linking On", EVENT_ID.Menu_SubLINKINGON, 0)

                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Select R Eye View", EVENT_ID.Menu_SubSELECTRIGHT, 0)
                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Select L Eye View", EVENT_ID.Menu_SubSELECTLEFT, 0)
                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Zoom R View In", EVENT_ID.Menu_SubZOOMRIGHTIN, 0)
                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Zoom R View Out", EVENT_ID.Menu_SubZOOMRIGHTOUT, 0)

                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Zero This Perspective", EVENT_ID.Menu_SubRESETCURRENT, 0)
                fsx_simconnect.MenuAddSubItem(EVENT_ID.Menu_MAINMENU, "Quick VC Reset", EVENT_ID.Menu_SubQUICKVCRESET, 0)

                ' The list repeats the in-sim submenu labels in the same order. Change both lists
                ' together.
                ' A reconnect fills the list anew rather than adding the items twice.
                lstMenu.Items.Clear()
                lstMenu.Items.Add("Start 3D")
                lstMenu.Items.Add("Stop 3D")
                lstMenu.Items.Add("Show 3D Window")
                lstMenu.Items.Add("Linking Off")
                lstMenu.Items.Add("Linking On")
                lstMenu.Items.Add("Select R Eye View")
                lstMenu.Items.Add("Select L Eye View")
                lstMenu.Items.Add("Zoom R View In")
                lstMenu.Items.Add("Zoom R View Out")
                lstMenu.Items.Add("Zero This Perspective")
                lstMenu.Items.Add("Quick VC Reset")

                'subscribe to simconnect System events
                fsx_simconnect.SubscribeToSystemEvent(EVENT_ID.SYSTEM_SIMSTART, "SimStart")
                fsx_simconnect.SubscribeToSystemEvent(EVENT_ID.SYSTEM_SIMSTOP, "SimStop")
                fsx_simconnect.SubscribeToSystemEvent(EVENT_ID.SYSTEM_FILE, "FlightLoaded")

                ' first setting basic group status then setting its priority
                fsx_simconnect.SetInputGroupState(InputGroupID.NotifiedGroup, SIMCONNECT_STATE.SIMCONNECT_STATE_OFF)
                fsx_simconnect.SetNotificationGroupPriority(InputGroupID.NotifiedGroup, 4000000000UI)

                fsx_simconnect.SetInputGroupState(InputGroupID.MenuGroup, UInteger.MaxValue)

            Catch ex As System.Runtime.InteropServices.COMException
                ' On failure the label and click indicator turn tomato, and fsx_simconnect is
                ' disposed and left Nothing, so a later call can retry.
                If fsx_simconnect IsNot Nothing Then fsx_simconnect.Dispose()
                fsx_simconnect = Nothing
                ConnectSimconnect.Text = "Simconnect Disconnected"
                ConnectSimconnect.BackColor = Color.Tomato
                lblClick.BackColor = Color.Tomato
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The open reply arrives through DefWndProc after the constructor has returned, so the label
    ''' turns green only once the simulator answers.
    ''' </summary>
    Private Sub simconnect_OnRecvOpen(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_OPEN)
        ConnectSimconnect.Text = "Simconnect Connected"
        ConnectSimconnect.BackColor = Color.LightGreen
        lblClick.BackColor = Color.LightGreen
    End Sub

    ''' <summary>
    ''' Disposing and clearing lets connectfsx open a new link and makes DefWndProc ignore late
    ''' messages.
    ''' </summary>
    Private Sub simconnect_OnRecvQuit(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV)
        fsx_simconnect.Dispose()
        fsx_simconnect = Nothing
        ConnectSimconnect.Text = "Simconnect Disconnected"
        ConnectSimconnect.BackColor = Color.Tomato
        lblClick.BackColor = Color.Tomato
    End Sub

    ''' <summary>
    ''' dwException is SimConnect's numeric exception code; the label shows it until the next open
    ''' or quit changes the text.
    ''' </summary>
    Private Sub simconnect_OnRecvException(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_EXCEPTION)
        ConnectSimconnect.Text = "Simconnect Exception " & data.dwException
    End Sub

    ''' <summary>
    ''' The menu events, and in 3D the camera and zoom events of the notified group: a change made in
    ''' one eye view is applied to both, once. The program's own events that come back while
    ''' ViewChangeInProgress or ZoomingInProgress is set start nothing.
    ''' </summary>
    Private Sub simconnect_OnRecvEvent(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_EVENT)
        Select Case data.uEventID
            Case EVENT_ID.Menu_SubSTART
                ' Start is handed to SaveForPatch by name, as ReadAC is on sim start.
                SaveForPatch("StartCapture")
            Case EVENT_ID.Menu_SubSTOP
                StopCapture()
            Case EVENT_ID.Menu_SubSHOW
                ' Restores the form from minimized and brings it forward.
                Me.WindowState = FormWindowState.Normal
                Me.Activate()
            Case EVENT_ID.Menu_SubLINKINGOFF
                LinkOff()
            Case EVENT_ID.Menu_SubLINKINGON
                SafeLink()
            Case EVENT_ID.Menu_SubSELECTRIGHT
                SelectRight()
            Case EVENT_ID.Menu_SubSELECTLEFT
                SelectLeft()
            Case EVENT_ID.Menu_SubZOOMRIGHTIN, EVENT_ID.Menu_SubZOOMRIGHTOUT
                ' Set before the zoom so its own echo starts nothing; this case does not clear it,
                ' which is left to tmrZoomReset.
                ZoomingInProgress = True
                SelectRight()
                ' Zoom R View In sends ZOOM_IN, Zoom R View Out sends ZOOM_OUT, to the right view
                ' only.
                SimCon(If(data.uEventID = EVENT_ID.Menu_SubZOOMRIGHTIN, EVENT_ID.EVENT_ZoomIn, EVENT_ID.EVENT_ZoomOut), True)
                tmrZoomReset.Enabled = True
            Case EVENT_ID.Menu_SubRESETCURRENT
                ' Eyepoint reset, then pan reset, sent without waits.
                SimCon(EVENT_ID.EVENT_EyePointReset, False)
                SimCon(EVENT_ID.EVENT_PanReset, False)
            Case EVENT_ID.Menu_SubQUICKVCRESET
                SimCon(EVENT_ID.EVENT_ViewReset, False)
            Case EVENT_ID.SYSTEM_SIMSTART
                ' ReadAC runs on sim start only in 3D and when aircraft detection is not
                ' overridden.
                If On3D And Not chkOverrideACDetection.Checked Then SaveForPatch("ReadAC")
            Case EVENT_ID.Cam_3DVC, EVENT_ID.Cam_3DSpot, EVENT_ID.Cam_3DLockedSpot, EVENT_ID.Cam_3DTower
                ' The flag is set before SafeView so camera events that arrive during its waits,
                ' its own sends included, are skipped; the Finally starts tmrViewReset even when
                ' SafeView throws.
                If On3D And Not ViewChangeInProgress Then
                    ViewChangeInProgress = True
                    Try
                        ' uEventID is a UInteger; CType turns it back into the EVENT_ID member
                        ' that SafeView transmits.
                        SafeView(CType(data.uEventID, EVENT_ID))
                    Finally
                        tmrViewReset.Enabled = True
                    End Try
                End If
            Case EVENT_ID.EVENT_ZoomIn, EVENT_ID.EVENT_ZoomOut
                ' Unlike the camera case, the flag is not set before the call, as SafeZoomIn and
                ' SafeZoomOut set it themselves.
                If On3D And Not ZoomingInProgress Then
                    Try
                        If data.uEventID = EVENT_ID.EVENT_ZoomIn Then SafeZoomIn() Else SafeZoomOut()
                    Finally
                        ' SafeZoomIn and SafeZoomOut clear the flag as they end; it stays set until
                        ' tmrZoomReset fires, so their own zoom events coming back start nothing.
                        ' The timer is started also when they throw, so zooms follow again.
                        ZoomingInProgress = True
                        tmrZoomReset.Enabled = True
                    End Try
                End If
        End Select
    End Sub

    ''' <summary>
    ''' FlightLoaded: in 3D the simulator goes full screen (Alt+Enter), except in the windowed top and
    ''' bottom format or when "Don't Auto Full Screen" is checked.
    ''' </summary>
    Private Sub simconnect_OnRecvLoad(ByVal sender As SimConnect, ByVal data As SIMCONNECT_RECV_EVENT_FILENAME)
        ' AppActivate brings the simulator forward so that the Alt+Enter sent as %{ENTER} goes to
        ' it.
        If On3D And Not chkOverrideAltEnter.Checked And Mode3D <> 1 Then
            AppActivate("Microsoft Flight Simulator X")
            SendKeys.SendWait("%{ENTER}")
        End If
    End Sub

#End Region

#End Region
End Class
