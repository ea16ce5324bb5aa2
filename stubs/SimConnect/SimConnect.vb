' Stand-in for the managed SimConnect library (Microsoft.FlightSimulator.SimConnect), so the program
' can run here under Mono. It has only the members the program calls. A connection talks to the
' simulator stand-in (Simulator.vb) in the same process; on Windows the real library and the real
' simulator replace both.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Microsoft.FlightSimulator.SimConnect

    Public Enum SIMCONNECT_EVENT_FLAG As UInteger
        [DEFAULT] = 0
        GROUPID_IS_PRIORITY = &H10
    End Enum

    Public Enum SIMCONNECT_GROUP_PRIORITY As UInteger
        HIGHEST = 1
    End Enum

    ''' <summary>A message from the simulator. A plain one is the quit message.</summary>
    Public Class SIMCONNECT_RECV
    End Class

    Public Class SIMCONNECT_RECV_OPEN
        Inherits SIMCONNECT_RECV
    End Class

    Public Class SIMCONNECT_RECV_EVENT
        Inherits SIMCONNECT_RECV
        Public uGroupID As UInteger
        Public uEventID As UInteger
        Public dwData As UInteger
    End Class

    Public Class SIMCONNECT_RECV_EVENT_FILENAME
        Inherits SIMCONNECT_RECV_EVENT
        Public szFileName As String
    End Class

    Public Class SIMCONNECT_RECV_EXCEPTION
        Inherits SIMCONNECT_RECV
        Public dwException As UInteger
        Public dwSendID As UInteger
        Public dwIndex As UInteger
    End Class

    ''' <summary>
    ''' One connection to the simulator. Messages are queued here and the client's window gets
    ''' UserEventWin32 posted; its DefWndProc then calls ReceiveMessage, which raises the events.
    ''' </summary>
    Public Class SimConnect
        Implements IDisposable

        Public Const SIMCONNECT_OBJECT_ID_USER As UInteger = 0

        Public Delegate Sub RecvOpenEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_OPEN)
        Public Delegate Sub RecvQuitEventHandler(sender As SimConnect, data As SIMCONNECT_RECV)
        Public Delegate Sub RecvEventEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_EVENT)
        Public Delegate Sub RecvEventFilenameEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_EVENT_FILENAME)
        Public Delegate Sub RecvExceptionEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_EXCEPTION)

        Public Event OnRecvOpen As RecvOpenEventHandler
        Public Event OnRecvQuit As RecvQuitEventHandler
        Public Event OnRecvEvent As RecvEventEventHandler
        Public Event OnRecvEventFilename As RecvEventFilenameEventHandler
        Public Event OnRecvException As RecvExceptionEventHandler

        ' What the simulator reads of this connection.
        Friend EventMap As New Dictionary(Of UInteger, String)          ' client event id -> sim event name ("" = custom)
        Friend GroupOf As New Dictionary(Of UInteger, UInteger)         ' client event id -> notification group
        Friend GroupPriority As New Dictionary(Of UInteger, UInteger)   ' group -> priority (lower comes first)
        Friend GroupState As New Dictionary(Of UInteger, UInteger)      ' input group -> state (recorded only)
        Friend SystemEvents As New Dictionary(Of String, UInteger)(StringComparer.OrdinalIgnoreCase)
        Friend Menus As New List(Of MenuEntry)

        Private Window As IntPtr
        Private UserMessage As UInteger
        Private EventHandle As System.Threading.WaitHandle
        Private Messages As New Queue(Of SIMCONNECT_RECV)
        Private SendID As UInteger

        ''' <summary>A menu item of this client: a main item, or a sub item under ParentID.</summary>
        Friend Class MenuEntry
            Public Text As String
            Public ID As UInteger
            Public ParentID As UInteger
            Public IsSub As Boolean
            Public Data As UInteger
        End Class

        Public Sub New(szName As String, hWnd As IntPtr, UserEventWin32 As UInteger, hEventHandle As System.Threading.WaitHandle, ConfigIndex As UInteger)
            Dim sim As Simulator = Simulator.Open()
            If sim Is Nothing Then
                Throw New COMException("The simulator is not running.", &H80004005)
            End If
            Window = hWnd
            UserMessage = UserEventWin32
            EventHandle = hEventHandle
            Simulator.Connections.Add(Me)
            Post(New SIMCONNECT_RECV_OPEN)
        End Sub

        Public Sub MapClientEventToSimEvent(EventID As [Enum], EventName As String)
            NextSend()
            EventMap(Id(EventID)) = If(EventName, "")
            Simulator.ConnectionsChanged()
        End Sub

        Public Sub AddClientEventToNotificationGroup(GroupID As [Enum], EventID As [Enum], bMaskable As Boolean)
            NextSend()
            GroupOf(Id(EventID)) = Id(GroupID)
        End Sub

        Public Sub SetNotificationGroupPriority(GroupID As [Enum], uPriority As UInteger)
            NextSend()
            GroupPriority(Id(GroupID)) = uPriority
        End Sub

        Public Sub SetInputGroupState(GroupID As [Enum], dwState As UInteger)
            NextSend()
            GroupState(Id(GroupID)) = dwState
        End Sub

        Public Sub SubscribeToSystemEvent(EventID As [Enum], SystemEventName As String)
            NextSend()
            SystemEvents(If(SystemEventName, "")) = Id(EventID)
        End Sub

        Public Sub MenuAddItem(szMenuItem As String, MenuEventID As [Enum], dwData As UInteger)
            NextSend()
            Menus.RemoveAll(Function(m) Not m.IsSub AndAlso m.ID = Id(MenuEventID))
            Menus.Add(New MenuEntry With {.Text = szMenuItem, .ID = Id(MenuEventID), .Data = dwData})
            Simulator.ConnectionsChanged()
        End Sub

        Public Sub MenuAddSubItem(MenuEventID As [Enum], szMenuItem As String, SubMenuEventID As [Enum], dwData As UInteger)
            NextSend()
            Menus.RemoveAll(Function(m) m.IsSub AndAlso m.ParentID = Id(MenuEventID) AndAlso m.ID = Id(SubMenuEventID))
            Menus.Add(New MenuEntry With {.Text = szMenuItem, .ID = Id(SubMenuEventID), .ParentID = Id(MenuEventID), .IsSub = True, .Data = dwData})
            Simulator.ConnectionsChanged()
        End Sub

        ''' <summary>Removes a main item and its sub items; one already gone is quiet.</summary>
        Public Sub MenuDeleteItem(MenuEventID As [Enum])
            NextSend()
            Menus.RemoveAll(Function(m) (Not m.IsSub AndAlso m.ID = Id(MenuEventID)) OrElse (m.IsSub AndAlso m.ParentID = Id(MenuEventID)))
            Simulator.ConnectionsChanged()
        End Sub

        Public Sub MenuDeleteSubItem(MenuEventID As [Enum], SubMenuEventID As [Enum])
            NextSend()
            Menus.RemoveAll(Function(m) m.IsSub AndAlso m.ParentID = Id(MenuEventID) AndAlso m.ID = Id(SubMenuEventID))
            Simulator.ConnectionsChanged()
        End Sub

        ''' <summary>
        ''' The simulator acts on the mapped sim event, then passes it on to the clients that hold it
        ''' in a notification group. An id this connection never mapped gives an exception message.
        ''' </summary>
        Public Sub TransmitClientEvent(ObjectID As UInteger, EventID As [Enum], dwData As UInteger, GroupID As [Enum], Flags As SIMCONNECT_EVENT_FLAG)
            NextSend()
            Dim key As UInteger = Id(EventID)
            If Not EventMap.ContainsKey(key) Then
                Post(New SIMCONNECT_RECV_EXCEPTION With {.dwException = 3, .dwSendID = SendID, .dwIndex = 2})
                Exit Sub
            End If
            Dim simEvent As String = EventMap(key)
            If simEvent = "" Then
                Simulator.PassOn(Nothing, Me, key, dwData)
            Else
                Simulator.Transmit(simEvent, dwData)
            End If
        End Sub

        ''' <summary>Writes the current flight to szFileName &amp; ".FLT".</summary>
        Public Sub FlightSave(szFileName As String, szTitle As String, szDescription As String, Flags As UInteger)
            NextSend()
            If Simulator.Current IsNot Nothing Then Simulator.Current.SaveFlight(szFileName, szTitle, szDescription)
        End Sub

        Public Sub FlightLoad(szFileName As String)
            NextSend()
            If Simulator.Current IsNot Nothing Then Simulator.Current.LoadFlight(szFileName)
        End Sub

        ''' <summary>Raises the queued messages one at a time; a handler may pump messages meanwhile.</summary>
        Public Sub ReceiveMessage()
            Dim data As SIMCONNECT_RECV
            Do
                SyncLock Messages
                    If Messages.Count = 0 Then Exit Sub
                    data = Messages.Dequeue()
                End SyncLock
                If TypeOf data Is SIMCONNECT_RECV_EVENT_FILENAME Then
                    RaiseEvent OnRecvEventFilename(Me, data)
                ElseIf TypeOf data Is SIMCONNECT_RECV_EVENT Then
                    RaiseEvent OnRecvEvent(Me, data)
                ElseIf TypeOf data Is SIMCONNECT_RECV_OPEN Then
                    RaiseEvent OnRecvOpen(Me, data)
                ElseIf TypeOf data Is SIMCONNECT_RECV_EXCEPTION Then
                    RaiseEvent OnRecvException(Me, data)
                Else
                    RaiseEvent OnRecvQuit(Me, data)
                End If
            Loop
        End Sub

        ''' <summary>Ends the connection: its menu items go and no more messages come.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock Messages
                Messages.Clear()
            End SyncLock
            Simulator.Connections.Remove(Me)
            Simulator.ConnectionsChanged()
        End Sub

        ''' <summary>
        ''' Queues a message and posts UserEventWin32 to the client's window, through Mono's
        ''' internal XplatUI.PostMessage (found by reflection). A connection that was disposed, or
        ''' whose simulator has quit, gets nothing more.
        ''' </summary>
        Friend Sub Post(data As SIMCONNECT_RECV)
            If Not Simulator.Connections.Contains(Me) Then Exit Sub
            SyncLock Messages
                Messages.Enqueue(data)
            End SyncLock
            If TypeOf EventHandle Is System.Threading.EventWaitHandle Then
                CType(EventHandle, System.Threading.EventWaitHandle).Set()
            End If
            If Window = IntPtr.Zero Then Exit Sub
            Try
                Dim method As MethodInfo = PostMethod()
                If method IsNot Nothing Then
                    Dim msgType As Type = method.GetParameters()(1).ParameterType
                    method.Invoke(Nothing, New Object() {Window, [Enum].ToObject(msgType, CInt(UserMessage)), IntPtr.Zero, IntPtr.Zero})
                End If
            Catch ex As Exception
                ' The client's window is gone: the message stays queued.
            End Try
        End Sub

        Private Shared PostMessageMethod As MethodInfo

        Private Shared Function PostMethod() As MethodInfo
            If PostMessageMethod Is Nothing Then
                Dim xplat As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI")
                If xplat Is Nothing Then Return Nothing
                For Each m As MethodInfo In xplat.GetMethods(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                    If m.Name = "PostMessage" Then
                        Dim p() As ParameterInfo = m.GetParameters()
                        If p.Length = 4 AndAlso p(0).ParameterType Is GetType(IntPtr) AndAlso p(1).ParameterType.IsEnum _
                            AndAlso p(2).ParameterType Is GetType(IntPtr) AndAlso p(3).ParameterType Is GetType(IntPtr) Then
                            PostMessageMethod = m
                        End If
                    End If
                Next
            End If
            Return PostMessageMethod
        End Function

        Private Sub NextSend()
            SendID = SendID + 1UI
        End Sub

        Friend Shared Function Id(value As [Enum]) As UInteger
            If value Is Nothing Then Return 0
            Return CUInt(Convert.ToInt64(value) And &HFFFFFFFFL)
        End Function

    End Class

End Namespace
