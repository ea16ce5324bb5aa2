Imports System.IO
Imports System.Threading
Imports Microsoft.FlightSimulator.SimConnect

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("FSXNative3D.Tests.ByName", "FSXNative3D.Tests")>
<Assembly: TestCaseOrderer("FSXNative3D.Tests.ByName", "FSXNative3D.Tests")>

''' <summary>
''' Runs the program as its start does, on one UI thread for the whole run: frmMain is created and
''' shown there, connects to the simulator stand-in in this process, and its timers and messages run
''' there. The tests look and act through Invoke. The simulator stays open between the tests, so the
''' test that closes it runs last (ByName).
''' </summary>
Public Module TheProgram
    Public ReadOnly RunPath As String = Application.StartupPath
    Private Marshal As Control

    ''' <summary>What the program threw on its UI thread; a test fails on it.</summary>
    Public ReadOnly Errors As New List(Of Exception)

    Private Sub StartUiThread()
        Dim Ready As New ManualResetEvent(False)
        Dim UiThread As New Thread(Sub()
                                       AddHandler Application.ThreadException, Sub(sender, e) Errors.Add(e.Exception)
                                       Marshal = New Control()
                                       Marshal.CreateControl()
                                       Ready.Set()
                                       Application.Run()
                                   End Sub)
        UiThread.SetApartmentState(ApartmentState.STA)
        UiThread.IsBackground = True
        UiThread.Start()
        Ready.WaitOne()
    End Sub

    ''' <summary>Runs Work on the UI thread; a program that hangs fails the test.</summary>
    Public Function Ui(Of T)(Work As Func(Of T)) As T
        If Marshal Is Nothing Then StartUiThread()
        Dim Running As IAsyncResult = Marshal.BeginInvoke(Work)
        Assert.True(Running.AsyncWaitHandle.WaitOne(TimeSpan.FromMinutes(2)), "the program hangs")
        Return CType(Marshal.EndInvoke(Running), T)
    End Function

    Public Sub Ui(Work As Action)
        Ui(Function()
               Work()
               Return True
           End Function)
    End Sub

    ''' <summary>Starts Work on the UI thread without waiting for it (it may open a message box).</summary>
    Public Sub UiBegin(Work As Action)
        If Marshal Is Nothing Then StartUiThread()
        Marshal.BeginInvoke(Work)
    End Sub

    Public Function WaitUntil(Condition As Func(Of Boolean), Optional Seconds As Integer = 30) As Boolean
        Dim Waited As Stopwatch = Stopwatch.StartNew()
        Do
            If Ui(Condition) Then Return True
            Thread.Sleep(100)
        Loop While Waited.Elapsed.TotalSeconds < Seconds
        Return False
    End Function

    ''' <summary>Lets the program run on for a while, for things that must not happen.</summary>
    Public Sub Pause(Seconds As Double)
        Thread.Sleep(CInt(Seconds * 1000))
        Ui(Sub() Application.DoEvents())
    End Sub

    Public Function StartProgram() As frmMain
        Dim Program As frmMain = Ui(Function() New frmMain())
        Ui(Sub() Program.Show())
        Assert.True(WaitUntil(Function() Program.ConnectSimconnect.Text = "Simconnect Connected"), "no connection")
        Return Program
    End Function

    Public Sub CloseProgram(Program As frmMain)
        ' Not in the middle of a job, which would go on after the connection is gone.
        WaitUntil(Function() Not (Program.ViewChangeInProgress Or Program.ZoomingInProgress Or Program.tmrSaveDelay.Enabled))
        Ui(Sub() Program.Close())
        ' The program waits for the FOV tool as it closes.
        Pause(0.5)
    End Sub

    Private Declare Sub mouse_event Lib "libuser32.so" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal cButtons As Integer, ByVal dwExtraInfo As Integer)

    ''' <summary>
    ''' A click into a part of the simulator that the program's window does not cover, which gives
    ''' the simulator the keyboard, as a person does.
    ''' </summary>
    Public Sub ClickSimulator()
        Ui(Sub()
               Dim Client As Rectangle = Sim().RectangleToScreen(Sim().ClientRectangle)
               Dim Covered As Rectangle() = Application.OpenForms.OfType(Of frmMain).Select(Function(f) f.Bounds).ToArray()
               Cursor.Position = {New Point(Client.Right - 20, Client.Bottom - 20), New Point(Client.Left + 20, Client.Bottom - 20), New Point(Client.Right - 20, Client.Top + 40)}.First(Function(p) Not Covered.Any(Function(r) r.Contains(p)))
               mouse_event(&H2 Or &H4, 0, 0, 0, 0)
           End Sub)
        Assert.True(WaitUntil(Function() Sim().ContainsFocus), "the simulator has no keyboard")
    End Sub

    Public Function Sim() As Simulator
        Return Simulator.Current
    End Function

    ''' <summary>Chooses Item from the simulator's menu named Menu, as a person would.</summary>
    Public Sub SimMenu(Menu As String, Item As String)
        Ui(Sub()
               Dim Top As ToolStripMenuItem = Sim().MainMenuStrip.Items.Cast(Of ToolStripMenuItem).First(Function(m) m.Text = Menu)
               Dim Found As ToolStripItem = Top.DropDownItems.Cast(Of ToolStripItem).Concat(Top.DropDownItems.OfType(Of ToolStripMenuItem).SelectMany(Function(m) m.DropDownItems.Cast(Of ToolStripItem))).First(Function(m) m.Text = Item)
               Found.PerformClick()
           End Sub)
    End Sub

    ''' <summary>
    ''' Clicks the mouse Clicks times in the middle of Target, or of the part Area of it (in its
    ''' client coordinates), as a person does: the program's window shown at the screen's top right,
    ''' clear of the points where the program clicks the eye views, and Target's tab open, after the
    ''' program has ended what it was doing (the clicks and keys of a command go on for a while after
    ''' the simulator shows its effect).
    ''' </summary>
    Public Sub ClickOn(Program As frmMain, Target As Control, Optional Area As Func(Of Rectangle) = Nothing, Optional Clicks As Integer = 1)
        Pause(1.5)
        Ui(Sub()
               Program.WindowState = FormWindowState.Normal
               Program.Location = New Point(Screen.PrimaryScreen.Bounds.Right - Program.Width - 10, 22)
               Program.Activate()
               Dim Page As TabPage = Program.tabMain.TabPages.Cast(Of TabPage).FirstOrDefault(Function(t) t.Contains(Target))
               If Page IsNot Nothing Then Program.tabMain.SelectedTab = Page
           End Sub)
        Assert.True(WaitUntil(Function() Program.ContainsFocus), "the program's window is not shown")
        ' The window manager raises it.
        Pause(0.5)
        Ui(Sub()
               Dim Part As Rectangle = If(Area Is Nothing, Target.ClientRectangle, Area())
               Cursor.Position = Target.PointToScreen(New Point(Part.Left + Part.Width \ 2, Part.Top + Part.Height \ 2))
               For i As Integer = 1 To Clicks
                   mouse_event(&H2 Or &H4, Cursor.Position.X, Cursor.Position.Y, 0, 0)
               Next
           End Sub)
        ' The program takes the clicks.
        Pause(0.5)
    End Sub

    ''' <summary>Double-clicks item Index of the program's menu list.</summary>
    Public Sub ListCommand(Program As frmMain, Index As Integer)
        ClickOn(Program, Program.lstMenu, Function() Program.lstMenu.GetItemRectangle(Index), 2)
    End Sub

    ''' <summary>Waits for the message box with the title Title and answers it with the button Answer.</summary>
    Public Sub AnswerBox(Title As String, Answer As String)
        Assert.True(WaitUntil(Function() Application.OpenForms.Cast(Of Form).Any(Function(f) f.Text = Title)), "no box " & Title)
        Ui(Sub()
               Dim Box As Form = Application.OpenForms.Cast(Of Form).First(Function(f) f.Text = Title)
               AllControls(Box).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = Answer).PerformClick()
           End Sub)
    End Sub

    Private Function AllControls(Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>Starts 3D from the simulator's menu and waits until the flight is loaded in 3D.</summary>
    Public Sub Start3D(Program As frmMain)
        SimMenu("Add-ons", "Start 3D")
        Assert.True(WaitUntil(Function() Program.On3D AndAlso Sim().CameraOf(3) <> ""), "3D did not start")
        ' The flight-loaded and sim-start events that follow.
        Pause(3)
    End Sub

    Public Function FileText(Name As String) As String
        Return File.ReadAllText(Path.Combine(RunPath, Name))
    End Function

    Public Sub WriteFile(Name As String, Text As String)
        File.WriteAllText(Path.Combine(RunPath, Name), Text)
    End Sub

    Public Sub DeleteFiles(ParamArray Names() As String)
        For Each Name As String In Names
            File.Delete(Path.Combine(RunPath, Name))
        Next
    End Sub
End Module

''' <summary>Runs the test classes in the order of their names, CloseTests last, and their tests likewise.</summary>
Public Class ByName
    Implements ITestCollectionOrderer, Sdk.ITestCaseOrderer

    Public Function OrderTestCollections(Collections As IEnumerable(Of Abstractions.ITestCollection)) As IEnumerable(Of Abstractions.ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return Collections.OrderBy(Function(c) c.DisplayName.EndsWith("." & NameOf(CloseTests))).ThenBy(Function(c) c.DisplayName, StringComparer.Ordinal)
    End Function

    Public Function OrderTestCases(Of TTestCase As Abstractions.ITestCase)(TestCases As IEnumerable(Of TTestCase)) As IEnumerable(Of TTestCase) Implements Sdk.ITestCaseOrderer.OrderTestCases
        Return TestCases.OrderBy(Function(t) t.TestMethod.Method.Name, StringComparer.Ordinal)
    End Function
End Class

''' <summary>
''' Each test starts from no saved settings, offsets or flight, and closes the program it started.
''' </summary>
Public MustInherit Class ProgramTest
    Implements IDisposable
    Public Const VC As String = "{C95EAB58-9E4A-4E2A-A34C-D8D9D948F078}"
    Public Const Spot As String = "{BCA3FDD1-FB83-4BBA-8407-4922A7F0D00C}"
    Protected Program As frmMain

    Public Sub New()
        DeleteFiles("FSXNative3D.CFG", "3DCamera_User.CFG", "Aircraft3D.CFG", "Current3D.FLT")
    End Sub

    ''' <summary>Starts the program with the simulator on its first sample flight.</summary>
    Protected Sub Start()
        Program = StartProgram()
        SimMenu("Flight", "Load Sample Flight 1")
        Assert.True(WaitUntil(Function() Sim().Aircraft = "Mooney Bravo"))
        ClickSimulator()
        ' Windowed, as a person leaves it.
        If Ui(Function() Sim().FullScreen) Then
            Ui(Sub()
                   AppActivate("Microsoft Flight Simulator X")
                   SendKeys.SendWait("%{ENTER}")
               End Sub)
            Assert.True(WaitUntil(Function() Not Sim().FullScreen))
        End If
    End Sub

    ''' <summary>Starts the program when its start shows a message box, and answers the box.</summary>
    Protected Sub StartBehindABox(Title As String, Answer As String)
        UiBegin(Sub()
                    Program = New frmMain()
                    Program.Show()
                End Sub)
        AnswerBox(Title, Answer)
        Assert.True(WaitUntil(Function() Program.ConnectSimconnect.Text = "Simconnect Connected"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Program IsNot Nothing AndAlso Not Ui(Function() Program.IsDisposed) Then CloseProgram(Program)
        Dim Thrown As String = String.Join(vbLf, Errors)
        Errors.Clear()
        Assert.Equal("", Thrown)
    End Sub
End Class
