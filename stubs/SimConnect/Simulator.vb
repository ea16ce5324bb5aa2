' Plain stand-in for the flight simulator (Microsoft Flight Simulator X), part of the SimConnect
' stand-in, so the program can run here under Mono. No flight model and no scenery: it keeps the
' current flight as the lines of its .FLT file, draws that flight's views, acts on the view events
' and keys the program uses, and has the "Add-ons" menu that clients fill. It opens in the client's
' own process with the first connection. On Windows the real simulator replaces it.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Namespace Microsoft.FlightSimulator.SimConnect

    Public Class Simulator
        Inherits Form

        Private Const SimTitle As String = "Microsoft Flight Simulator X"

        ' The four cameras of the sample flights, in camera number order 9, 8, 7, 6.
        Private Shared CameraNumbers() As Integer = {9, 8, 7, 6}
        Private Shared CameraGuids() As String = {"{C95EAB58-9E4A-4E2A-A34C-D8D9D948F078}", "{BCA3FDD1-FB83-4BBA-8407-4922A7F0D00C}", "{BCA3FDD1-FB83-4BBA-8407-4922A7F0D00D}", "{60BC0819-BD04-4AF6-8954-8FC8AA3545FF}"}
        Private Shared CameraTitles() As String = {"Virtual Cockpit", "Spot", "Locked Spot", "Nearest Tower"}
        Private Shared ViewColors() As Color = {Color.FromArgb(40, 90, 140), Color.FromArgb(140, 60, 40), Color.FromArgb(40, 120, 60), Color.FromArgb(120, 100, 30)}
        Private Shared BorderColor As Color = Color.FromArgb(160, 160, 160)
        Private Const BorderWidth As Integer = 4

        Friend Shared Connections As New List(Of SimConnect)
        Private Shared CurrentSim As Simulator
        Private Shared HasQuit As Boolean

        Private Lines As New List(Of String)
        Private IsLinked As Boolean
        Private AltHeld As Boolean
        Private SavedState As FormWindowState
        Private SavedBounds As Rectangle
        Private WithEvents View As ViewPanel
        Private MenuBar As MenuStrip
        Private FlightMenu, EventsMenu, AddOnsMenu As ToolStripMenuItem
        Private ViewFont As New Font(FontFamily.GenericSansSerif, 12)

        ''' <summary>The panel the views are drawn in, double buffered.</summary>
        Private Class ViewPanel
            Inherits Panel
            Public Sub New()
                DoubleBuffered = True
                ResizeRedraw = True
            End Sub
        End Class

#Region "Hooks for tests"
        ''' <summary>The open simulator, or Nothing.</summary>
        Public Shared ReadOnly Property Current As Simulator
            Get
                Return CurrentSim
            End Get
        End Property

        ''' <summary>The number of the view with Active=True (else the first; 0 when the flight has no window).</summary>
        Public ReadOnly Property ActiveWindow As Integer
            Get
                Dim w As Integer
                For Each w In Windows()
                    If UCase(Trim(GetVal(FindHeader("[Window." & w & "]"), "Active"))) = "TRUE" Then Return w
                Next
                If Windows().Count > 0 Then Return Windows()(0)
                Return 0
            End Get
        End Property

        ''' <summary>The CurrentCamera Guid of a window ("" when there is none).</summary>
        Public Function CameraOf(window As Integer) As String
            Dim s As String = GetVal(FindHeader("[Window." & window & "]"), "CurrentCamera")
            If s Is Nothing Then Return ""
            Return Trim(s)
        End Function

        ''' <summary>The zoom of a window's current camera (0 when it has no such camera section).</summary>
        Public Function ZoomOf(window As Integer) As Single
            Dim s As Integer = CameraSection(window)
            If s < 0 Then Return 0
            Return CSng(Val(GetVal(s, "Zoom")))
        End Function

        Public ReadOnly Property Linked As Boolean
            Get
                Return IsLinked
            End Get
        End Property

        Public ReadOnly Property FullScreen As Boolean
            Get
                Return FormBorderStyle = FormBorderStyle.None
            End Get
        End Property

        ''' <summary>The aircraft of the current flight (Sim= of [Sim.0]).</summary>
        Public ReadOnly Property Aircraft As String
            Get
                Return GetVal(FindHeader("[Sim.0]"), "Sim")
            End Get
        End Property

        ''' <summary>The texts of the Add-ons sub items, in order.</summary>
        Public ReadOnly Property MenuItems As String()
            Get
                Dim texts As New List(Of String)
                Dim c As SimConnect
                Dim m As SimConnect.MenuEntry
                For Each c In Connections
                    For Each m In c.Menus
                        If m.IsSub Then texts.Add(m.Text)
                    Next
                Next
                Return texts.ToArray()
            End Get
        End Property

        ''' <summary>A person pressing the key of a sim event: the simulator acts on it and passes it on.</summary>
        Public Sub Press(simEventName As String)
            Transmit(simEventName, 0)
        End Sub
#End Region

#Region "Connections"
        ''' <summary>The running simulator; the first call opens it. Nothing once it has quit.</summary>
        Friend Shared Function Open() As Simulator
            If CurrentSim Is Nothing And Not HasQuit Then
                CurrentSim = New Simulator
                CurrentSim.Show()
            End If
            Return CurrentSim
        End Function

        Friend Shared Sub ConnectionsChanged()
            If CurrentSim IsNot Nothing Then CurrentSim.BuildMenus()
        End Sub

        ''' <summary>The simulator acts on a named sim event, then passes it on.</summary>
        Friend Shared Sub Transmit(simEvent As String, dwData As UInteger)
            If CurrentSim IsNot Nothing Then CurrentSim.Act(simEvent, dwData)
            PassOn(simEvent, Nothing, 0, dwData)
        End Sub

        ''' <summary>
        ''' Sends an event to every connection holding a client event for it in a notification
        ''' group, lower group priority numbers first. A named sim event reaches every client event
        ''' mapped to that name; a custom one (simEvent Nothing) only its own connection and id.
        ''' </summary>
        Friend Shared Sub PassOn(simEvent As String, owner As SimConnect, ownerID As UInteger, dwData As UInteger)
            Dim sends As New List(Of Tuple(Of UInteger, SimConnect, SIMCONNECT_RECV_EVENT))
            Dim c As SimConnect
            Dim pair As KeyValuePair(Of UInteger, String)
            Dim group, priority As UInteger
            Dim hit As Boolean
            For Each c In Connections
                For Each pair In c.EventMap
                    If simEvent Is Nothing Then
                        hit = c Is owner And pair.Key = ownerID
                    Else
                        hit = String.Equals(pair.Value, simEvent, StringComparison.OrdinalIgnoreCase)
                    End If
                    If hit AndAlso c.GroupOf.TryGetValue(pair.Key, group) Then
                        If Not c.GroupPriority.TryGetValue(group, priority) Then priority = UInteger.MaxValue  ' none set: last
                        sends.Add(Tuple.Create(priority, c, New SIMCONNECT_RECV_EVENT With {.uGroupID = group, .uEventID = pair.Key, .dwData = dwData}))
                    End If
                Next
            Next
            Dim s As Tuple(Of UInteger, SimConnect, SIMCONNECT_RECV_EVENT)
            For Each s In sends.OrderBy(Function(t) t.Item1)
                s.Item2.Post(s.Item3)
            Next
        End Sub

        Private Shared Sub SendMenuEvent(c As SimConnect, m As SimConnect.MenuEntry)
            Dim group As UInteger
            If Not c.GroupOf.TryGetValue(m.ID, group) Then group = 0
            c.Post(New SIMCONNECT_RECV_EVENT With {.uGroupID = group, .uEventID = m.ID, .dwData = m.Data})
        End Sub
#End Region

#Region "Window"
        Friend Sub New()
            Text = SimTitle
            StartPosition = FormStartPosition.Manual
            Location = New Point(0, 0)
            Size = New Size(800, 600)
            KeyPreview = True

            View = New ViewPanel
            View.Dock = DockStyle.Fill
            View.BackColor = Color.FromArgb(10, 20, 30)
            Controls.Add(View)

            MenuBar = New MenuStrip
            FlightMenu = New ToolStripMenuItem("Flight")
            FlightMenu.DropDownItems.Add("Load Sample Flight 1", Nothing, Sub() LoadFlight(SamplePath("Sample1.FLT")))
            FlightMenu.DropDownItems.Add("Load Sample Flight 2", Nothing, Sub() LoadFlight(SamplePath("Sample2.FLT")))
            EventsMenu = New ToolStripMenuItem("Events")
            AddOnsMenu = New ToolStripMenuItem("Add-ons")
            MenuBar.Items.Add(FlightMenu)
            MenuBar.Items.Add(EventsMenu)
            MenuBar.Items.Add(AddOnsMenu)
            Controls.Add(MenuBar)
            MainMenuStrip = MenuBar

            Dim first As String = SamplePath("Sample1.FLT")
            If File.Exists(first) Then Lines = New List(Of String)(File.ReadAllLines(first, System.Text.Encoding.Default))
            BuildMenus()
        End Sub

        Private Shared Function SamplePath(name As String) As String
            Return Path.Combine(Path.GetDirectoryName(GetType(Simulator).Assembly.Location), name)
        End Function

        ''' <summary>Closing the window is the simulator quitting: every client gets OnRecvQuit.</summary>
        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            Dim c As SimConnect
            HasQuit = True
            CurrentSim = Nothing
            For Each c In Connections.ToArray()
                c.Post(New SIMCONNECT_RECV)
            Next
            Connections.Clear()
            MyBase.OnFormClosed(e)
        End Sub

        ''' <summary>
        ''' Ctrl+Tab activates the next view, Alt+Enter toggles full screen. Keys dispatched by the
        ''' message loop come through ProcessCmdKey; under Mono, keys that SendKeys.SendWait or
        ''' Application.DoEvents dispatch skip it and come only through OnKeyDown (KeyPreview).
        ''' </summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            If ViewKey(keyData) Then Return True
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If ViewKey(e.KeyData) Then e.Handled = True
            MyBase.OnKeyDown(e)
        End Sub

        ''' <summary>
        ''' Mono's SendKeys delivers the Alt of "%{ENTER}" as a key with no key code, and the Enter
        ''' after it without the Alt modifier, so a key down without a code counts as Alt held until
        ''' its key up.
        ''' </summary>
        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            If e.KeyCode = Keys.Menu Or e.KeyCode = Keys.None Then AltHeld = False
            MyBase.OnKeyUp(e)
        End Sub

        Private Function ViewKey(keyData As Keys) As Boolean
            Dim code As Keys = keyData And Keys.KeyCode
            If code = Keys.Menu Or code = Keys.None Then
                AltHeld = True
            ElseIf code = Keys.Tab And (keyData And Keys.Control) = Keys.Control Then
                NextView()
                Return True
            ElseIf code = Keys.Enter And ((keyData And Keys.Alt) = Keys.Alt Or AltHeld) Then
                ToggleFullScreen()
                Return True
            End If
            Return False
        End Function

        Private Sub NextView()
            Dim list As List(Of Integer) = Windows()
            If list.Count = 0 Then Exit Sub
            SetActive(list((list.IndexOf(ActiveWindow) + 1) Mod list.Count))
        End Sub

        ' Full screen is no border and the screen's bounds. Under Mono, Maximized does nothing without
        ' a window manager, and with one (openbox) the window kept the maximized size when restored.
        Private Sub ToggleFullScreen()
            If FullScreen Then
                FormBorderStyle = FormBorderStyle.Sizable
                Bounds = SavedBounds
                If SavedState = FormWindowState.Maximized Then WindowState = FormWindowState.Maximized
            Else
                SavedState = WindowState
                If WindowState <> FormWindowState.Normal Then WindowState = FormWindowState.Normal
                SavedBounds = Bounds
                FormBorderStyle = FormBorderStyle.None
                Bounds = Screen.FromControl(Me).Bounds
            End If
        End Sub

        ''' <summary>A click gives the simulator the keyboard and activates the highest-numbered view under the pointer.</summary>
        Private Sub View_MouseDown(sender As Object, e As MouseEventArgs) Handles View.MouseDown
            Dim w, hit As Integer
            Focus()
            For Each w In Windows()
                If ViewRect(w).Contains(e.Location) Then hit = w
            Next
            If hit > 0 Then SetActive(hit)
        End Sub

        Private Sub SetActive(window As Integer)
            Dim w As Integer
            For Each w In Windows()
                SetVal(FindHeader("[Window." & w & "]"), "Active", If(w = window, "True", "False"))
            Next
            View.Invalidate()
        End Sub

        ''' <summary>A view's rectangle: ScreenUniCoords (x, y, w, h) in 8192 x 6144 units of the panel.</summary>
        Private Function ViewRect(window As Integer) As Rectangle
            Dim parts() As String = Split(GetVal(FindHeader("[Window." & window & "]"), "ScreenUniCoords") & "", ",")
            If parts.Length < 4 Then Return Rectangle.Empty
            Dim cw As Integer = View.ClientSize.Width, ch As Integer = View.ClientSize.Height
            Dim x0 As Integer = CInt(Int(Val(parts(0)) * cw / 8192)), y0 As Integer = CInt(Int(Val(parts(1)) * ch / 6144))
            Dim x1 As Integer = CInt(Int((Val(parts(0)) + Val(parts(2))) * cw / 8192)), y1 As Integer = CInt(Int((Val(parts(1)) + Val(parts(3))) * ch / 6144))
            Return New Rectangle(x0, y0, x1 - x0, y1 - y0)
        End Function

        ''' <summary>Draws each view over the earlier ones; the active one gets a gray border.</summary>
        Private Sub View_Paint(sender As Object, e As PaintEventArgs) Handles View.Paint
            Dim w As Integer, r As Rectangle, text As String
            Dim active As Integer = ActiveWindow
            For Each w In Windows()
                r = ViewRect(w)
                Using fill As New SolidBrush(ViewColors((w - 1) Mod ViewColors.Length))
                    e.Graphics.FillRectangle(fill, r)
                End Using
                text = "Window " & w & vbCrLf & CameraTitle(CameraOf(w)) & vbCrLf & "Zoom " & ZoomOf(w).ToString(Globalization.CultureInfo.InvariantCulture)
                e.Graphics.DrawString(text, ViewFont, Brushes.White, r.X + 16, r.Y + 16)
                If w = active Then
                    Using border As New SolidBrush(BorderColor)
                        e.Graphics.FillRectangle(border, r.X, r.Y, r.Width, BorderWidth)
                        e.Graphics.FillRectangle(border, r.X, r.Bottom - BorderWidth, r.Width, BorderWidth)
                        e.Graphics.FillRectangle(border, r.X, r.Y, BorderWidth, r.Height)
                        e.Graphics.FillRectangle(border, r.Right - BorderWidth, r.Y, BorderWidth, r.Height)
                    End Using
                End If
            Next
        End Sub

        ''' <summary>Fills Add-ons with the clients' items and Events with the named sim events they mapped.</summary>
        Private Sub BuildMenus()
            Dim c As SimConnect, m, s As SimConnect.MenuEntry
            Dim item As ToolStripMenuItem
            Dim names As New List(Of String)
            AddOnsMenu.DropDownItems.Clear()
            EventsMenu.DropDownItems.Clear()
            For Each c In Connections
                Dim conn As SimConnect = c
                For Each m In c.Menus
                    If Not m.IsSub Then
                        Dim main As SimConnect.MenuEntry = m
                        item = New ToolStripMenuItem(m.Text)
                        For Each s In c.Menus
                            If s.IsSub And s.ParentID = m.ID Then
                                Dim subEntry As SimConnect.MenuEntry = s
                                item.DropDownItems.Add(s.Text, Nothing, Sub() SendMenuEvent(conn, subEntry))
                            End If
                        Next
                        If item.DropDownItems.Count = 0 Then AddHandler item.Click, Sub() SendMenuEvent(conn, main)
                        AddOnsMenu.DropDownItems.Add(item)
                    End If
                Next
                For Each pair As KeyValuePair(Of UInteger, String) In c.EventMap
                    If pair.Value <> "" And Not names.Contains(UCase(pair.Value)) Then names.Add(UCase(pair.Value))
                Next
            Next
            names.Sort()
            For Each name As String In names
                Dim simEvent As String = name
                EventsMenu.DropDownItems.Add(simEvent, Nothing, Sub() Press(simEvent))
            Next
        End Sub
#End Region

#Region "Flight"
        Private Shared Function FltPath(fileName As String) As String
            If fileName.EndsWith(".FLT", StringComparison.OrdinalIgnoreCase) Then Return fileName
            Return fileName & ".FLT"
        End Function

        ''' <summary>Writes the current flight (CRLF lines, Encoding.Default) with the given title and description.</summary>
        Friend Sub SaveFlight(fileName As String, title As String, description As String)
            Dim main As Integer = FindHeader("[Main]")
            If title IsNot Nothing Then SetVal(main, "Title", title)
            If description IsNot Nothing Then SetVal(main, "Description", description)
            ' As bytes, so no byte order mark is written (under Mono Encoding.Default is UTF-8).
            File.WriteAllBytes(FltPath(fileName), System.Text.Encoding.Default.GetBytes(String.Join(vbCrLf, Lines) & vbCrLf))
        End Sub

        ''' <summary>Makes a .FLT file the current flight, repaints, then sends FlightLoaded and SimStart.</summary>
        Friend Sub LoadFlight(fileName As String)
            Dim file As String = FltPath(fileName)
            If Not System.IO.File.Exists(file) Then Exit Sub
            Lines = New List(Of String)(System.IO.File.ReadAllLines(file, System.Text.Encoding.Default))
            ' The loaded flight's views start unlinked.
            IsLinked = False
            View.Refresh()
            Dim c As SimConnect, id As UInteger
            For Each c In Connections.ToArray()
                If c.SystemEvents.TryGetValue("FlightLoaded", id) Then
                    c.Post(New SIMCONNECT_RECV_EVENT_FILENAME With {.uEventID = id, .szFileName = file})
                End If
                If c.SystemEvents.TryGetValue("SimStart", id) Then
                    c.Post(New SIMCONNECT_RECV_EVENT With {.uEventID = id})
                End If
            Next
        End Sub

        ''' <summary>What the simulator does with a sim event; events not listed here are only passed on.</summary>
        Private Sub Act(simEvent As String, dwData As UInteger)
            Dim w, s, i As Integer
            Dim name As String = UCase(simEvent)
            Dim targets As New List(Of Integer)
            If IsLinked Then
                targets = Windows()
            ElseIf ActiveWindow > 0 Then
                targets.Add(ActiveWindow)
            End If
            For Each w In targets
                s = CameraSection(w)
                Select Case name
                    Case "VIEW_CAMERA_SELECT_6", "VIEW_CAMERA_SELECT_7", "VIEW_CAMERA_SELECT_8", "VIEW_CAMERA_SELECT_9"
                        i = Array.IndexOf(CameraNumbers, CInt(Val(name.Substring(19))))
                        SetVal(FindHeader("[Window." & w & "]"), "CurrentCamera", CameraGuids(i))
                    Case "ZOOM_IN", "ZOOM_OUT"
                        If s >= 0 Then
                            Dim zoom As Double = Val(GetVal(s, "Zoom"))
                            If zoom <= 0 Then zoom = 1
                            zoom = If(name = "ZOOM_IN", zoom * 1.25, zoom / 1.25)
                            SetVal(s, "Zoom", Math.Round(zoom, 3).ToString(Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "EYEPOINT_RESET"
                        SetVal(s, "Translation", "0, 0, 0")
                    Case "PAN_RESET"
                        If GetVal(s, "Rotation") IsNot Nothing Then SetVal(s, "Rotation", "0, 0, 0")
                    Case "VIEW_RESET"
                        SetVal(s, "Zoom", "1")
                        SetVal(s, "Translation", "0, 0, 0")
                        If GetVal(s, "Rotation") IsNot Nothing Then SetVal(s, "Rotation", "0, 0, 0")
                End Select
            Next
            Select Case name
                Case "VIEW_LINKING_SET"
                    IsLinked = dwData <> 0
                Case "VIEW_LINKING_TOGGLE"
                    IsLinked = Not IsLinked
            End Select
            View.Invalidate()
        End Sub

        Private Shared Function CameraTitle(guid As String) As String
            Dim i As Integer
            For i = 0 To CameraGuids.Length - 1
                If String.Equals(CameraGuids(i), guid, StringComparison.OrdinalIgnoreCase) Then Return CameraTitles(i)
            Next
            Return guid
        End Function

        ''' <summary>The window numbers of the current flight's [Window.N] sections, ascending.</summary>
        Private Function Windows() As List(Of Integer)
            Dim list As New List(Of Integer)
            Dim line As String
            For Each line In Lines
                line = Trim(line)
                If line.StartsWith("[Window.", StringComparison.OrdinalIgnoreCase) And line.EndsWith("]") Then
                    list.Add(CInt(Val(line.Substring(8))))
                End If
            Next
            list.Sort()
            Return list
        End Function

        ''' <summary>The [Camera.W.K] section of a window whose Guid is the window's CurrentCamera, or -1.</summary>
        Private Function CameraSection(window As Integer) As Integer
            Dim i As Integer
            Dim guid As String = CameraOf(window)
            For i = 0 To Lines.Count - 1
                If Lines(i).StartsWith("[Camera." & window & ".", StringComparison.OrdinalIgnoreCase) Then
                    If String.Equals(Trim(GetVal(i, "Guid")), guid, StringComparison.OrdinalIgnoreCase) Then Return i
                End If
            Next
            Return -1
        End Function

        Private Function FindHeader(header As String) As Integer
            Dim i As Integer
            For i = 0 To Lines.Count - 1
                If String.Equals(Trim(Lines(i)), header, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The line number of Key= in the section starting at a header line, or -1.</summary>
        Private Function FindKey(header As Integer, key As String) As Integer
            Dim i, p As Integer
            If header < 0 Then Return -1
            For i = header + 1 To Lines.Count - 1
                If Lines(i).StartsWith("[") Then Exit For
                p = Lines(i).IndexOf("="c)
                If p > 0 AndAlso String.Equals(Trim(Lines(i).Substring(0, p)), key, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Private Function GetVal(header As Integer, key As String) As String
            Dim i As Integer = FindKey(header, key)
            If i < 0 Then Return Nothing
            Return Lines(i).Substring(Lines(i).IndexOf("="c) + 1)
        End Function

        ''' <summary>Sets Key=value in place; a missing key goes after the section's last line that is not blank.</summary>
        Private Sub SetVal(header As Integer, key As String, value As String)
            If header < 0 Then Exit Sub
            Dim i As Integer = FindKey(header, key)
            If i >= 0 Then
                Lines(i) = Lines(i).Substring(0, Lines(i).IndexOf("="c) + 1) & value
            Else
                i = header + 1
                Do While i < Lines.Count AndAlso Not Lines(i).StartsWith("[")
                    i = i + 1
                Loop
                Do While i > header + 1 AndAlso Trim(Lines(i - 1)) = ""
                    i = i - 1
                Loop
                Lines.Insert(i, key & "=" & value)
            End If
        End Sub
#End Region

    End Class

End Namespace
