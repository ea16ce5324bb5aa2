' Turns double-clicks on a menu list into SimConnect menu events, clears the zoom and view busy
' flags from one-shot timers, and re-runs screen detection on request. It also declares the camera
' record, a helper that lists a window's child handles, and the enums and structures used when
' talking to SimConnect. The busy flags are only cleared here; the timers that clear them are
' turned off inside their own ticks, so each fires once per time it is enabled.
Imports System.Runtime.InteropServices
Imports Microsoft.FlightSimulator.SimConnect

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True by the resume button; nothing in this class sets it back to False.
    ''' </summary>
    Public On3D As Boolean

    Public SettingUp As Boolean

    ''' <summary>
    ''' Cleared when tmrViewReset fires.
    ''' </summary>
    Public ViewChangeInProgress As Boolean

    ''' <summary>
    ''' The list index maps to the Menu_Sub events in their declared order, 0 to 10. Any other
    ''' index, including -1 when nothing is selected, matches no case and sends nothing. Every call
    ''' passes False as SimCon's second argument.
    ''' </summary>
    Private Sub lstMenu_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstMenu.DoubleClick

        Select Case lstMenu.SelectedIndex
            Case 0
                SimCon(EVENT_ID.Menu_SubSTART, False)
            Case 1
                SimCon(EVENT_ID.Menu_SubSTOP, False)
            Case 2
                SimCon(EVENT_ID.Menu_SubSHOW, False)
            Case 3
                SimCon(EVENT_ID.Menu_SubLINKINGOFF, False)
            Case 4
                SimCon(EVENT_ID.Menu_SubLINKINGON, False)
            Case 5
                SimCon(EVENT_ID.Menu_SubSELECTRIGHT, False)
            Case 6
                SimCon(EVENT_ID.Menu_SubSELECTLEFT, False)
            Case 7
                ' simconnect_OnRecvEvent selects the right side and zooms it once the double-click
                ' has ended; a click made here would go back to the list.
                SimCon(EVENT_ID.Menu_SubZOOMRIGHTIN, False)
            Case 8
                SimCon(EVENT_ID.Menu_SubZOOMRIGHTOUT, False)
            Case 9
                SimCon(EVENT_ID.Menu_SubRESETCURRENT, False)
            Case 10
                SimCon(EVENT_ID.Menu_SubQUICKVCRESET, False)
        End Select

    End Sub

    Private Sub lstMenu_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstMenu.SelectedIndexChanged

    End Sub

    Private Sub cmdResume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResume.Click

        On3D = True


    End Sub

    ''' <summary>
    ''' Disabling the timer inside its own tick makes it fire only once, so ZoomingInProgress drops
    ''' back to False one interval after the timer was enabled.
    ''' </summary>
    Private Sub tmrZoomReset_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrZoomReset.Tick

        ZoomingInProgress = False
        tmrZoomReset.Enabled = False

    End Sub

    ''' <summary>
    ''' One-shot like tmrZoomReset: clears ViewChangeInProgress once, then stops itself.
    ''' </summary>
    Private Sub tmrViewReset_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrViewReset.Tick

        ViewChangeInProgress = False
        tmrViewReset.Enabled = False


    End Sub

    Private Sub cmdReDetectScreens_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReDetectScreens.Click

        WhatScreens()

    End Sub

    ''' <summary>
    ''' Instances compare by ACName alone, so sorting gathers cameras by aircraft name. Cameras with
    ''' the same ACName compare as equal whatever their other fields hold. An argument that is not a
    ''' CameraDef makes DirectCast throw, and a Nothing ACName on this instance throws as well.
    ''' </summary>
    Structure CameraDef
        Implements IComparable
        Public ACName, Title, Guid As String, Zoom As Single, Translation, Rotation As String
        Public ChaseDirection, ChaseDistance, ChaseAltitude As Single

        Overloads Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return ACName.CompareTo(DirectCast(obj, CameraDef).ACName)
        End Function

    End Structure

    Public Class NativeMethods
        Public Delegate Function EnumWindowProcess(ByVal Handle As IntPtr, ByVal Parameter As IntPtr) As Boolean

        Private Declare Auto Function EnumChildWindows Lib "User32.dll" (ByVal WindowHandle As IntPtr, ByVal Callback As EnumWindowProcess, ByVal lParam As IntPtr) As Boolean

        Public Shared Function GetChildWindows(ByVal ParentHandle As IntPtr) As IntPtr()
            Dim Result As New List(Of IntPtr)
            ' The GCHandle turns the managed list into an IntPtr that can pass through the native
            ' call as lParam, and it keeps the list alive while the callbacks run.
            Dim ListHandle As GCHandle = GCHandle.Alloc(Result)
            Try
                Dim ListPointer As IntPtr = GCHandle.ToIntPtr(ListHandle)
                EnumChildWindows(ParentHandle, AddressOf EnumWindow, ListPointer)
            Finally
                ' Freeing in Finally releases the handle even if a callback throws partway through
                ' the enumeration.
                If ListHandle.IsAllocated Then ListHandle.Free()
            End Try
            ' A window with no children gives an empty array.
            Return Result.ToArray
        End Function

        ''' <summary>
        ''' Recovers the list from the handle passed as lParam and appends each child handle.
        ''' Returning True tells EnumChildWindows to keep going, so every child is collected.
        ''' </summary>
        Private Shared Function EnumWindow(ByVal Handle As IntPtr, ByVal Parameter As IntPtr) As Boolean
            Dim ListHandle As GCHandle = GCHandle.FromIntPtr(Parameter)
            Dim List As List(Of IntPtr) = DirectCast(ListHandle.Target, List(Of IntPtr))
            If (List Is Nothing) Then Throw New Exception("GCHandle Target could not be cast as List(Of IntPtr)")
            List.Add(Handle)
            Return True
        End Function
    End Class


#Region "COMMUNICATION WITH SIMCONNECT"

    Enum SIMCONNECT_STATE
        SIMCONNECT_STATE_OFF
        SIMCONNECT_STATE_ON
    End Enum

    Enum InputGroupID
        NotifiedGroup
        MenuGroup
    End Enum

    Enum hSimconnect
        Group1
    End Enum

    Enum GROUP_ID
        INPUT_GROUP
    End Enum

    ''' <summary>
    ''' Members are numbered from 0 in declaration order, so adding one in the middle renumbers all
    ''' the members after it.
    ''' </summary>
    Private Enum EVENT_ID

        EVENT_LinkingSet
        EVENT_LinkingToggle
        EVENT_ViewReset
        EVENT_PanReset
        EVENT_EyePointReset
        EVENT_ViewMode
        Cam_3DTower
        Cam_3DLockedSpot
        Cam_3DSpot
        Cam_3DVC

        EVENT_NextSubView
        EVENT_PrevSubView

        EVENT_ZoomIn
        EVENT_ZoomOut
        EVENT_ZoomInFine
        EVENT_ZoomOutFine
        EVENT_ZoomPlus
        EVENT_ZoomMinus

        EVENT_ViewForward
        EVENT_ViewRear

        EVENT_PanLeft
        EVENT_PanRight
        EVENT_PanUp
        EVENT_PanDown
        EVENT_PanLeftUp
        EVENT_PanLeftDown
        EVENT_PanRightUp
        EVENT_PanRightDown
        EVENT_PanTiltLeft
        EVENT_PanTiltRight

        EVENT_EyePointLeft
        EVENT_EyePointRight

        Menu_MAINMENU
        Menu_SubSTART
        Menu_SubSTOP
        Menu_SubSHOW
        Menu_SubLINKINGOFF
        Menu_SubLINKINGON
        Menu_SubSELECTRIGHT
        Menu_SubSELECTLEFT
        Menu_SubZOOMRIGHTIN
        Menu_SubZOOMRIGHTOUT
        Menu_SubRESETCURRENT
        Menu_SubQUICKVCRESET

        SYSTEM_SIMSTART
        SYSTEM_SIMSTOP

        SYSTEM_FILE


    End Enum

    Private Enum DEFINITIONS
        Struct1
    End Enum

    Private Enum DATA_REQUESTS
        REQUEST_1
    End Enum


    Public Delegate Function CallBack(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean

    ''' <summary>
    ''' Sequential layout keeps the four Integer fields in the order Left, Top, Right, Bottom, which
    ''' matches the Win32 RECT layout used in native calls.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer

    End Structure

#End Region

End Class
