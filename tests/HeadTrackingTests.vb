''' <summary>
''' Head tracking and the click points: SelectMain reads the gray border of the active eye view on
''' the screen and sends the Ctrl+Tabs that make the main view active; UpdateClickCoords puts the
''' click points into the eye views of the simulator's window for each format.
''' </summary>
Public Class HeadTrackingTests
    Inherits ProgramTest

    <Theory>
    <InlineData(0)>
    <InlineData(2)>
    Public Sub SelectMainMakesTheMainViewActiveAgain(Format As Integer)
        WriteFile("FSXNative3D.CFG", "3DFormat=" & Format & vbCrLf & "3DScreen=0" & vbCrLf & "SelectByClick=0" & vbCrLf & "DelayFactor=100" & vbCrLf & "HeadTracking=1" & vbCrLf & "BorderThreshold=30" & vbCrLf & "Previous3DView=" & vbCrLf)
        Start()
        Start3D(Program)
        ' No border: the main view is active already. Then the left (top) and right (bottom) view.
        For Each EyeView As Integer In {1, 2, 3}
            Ui(Sub()
                   Do Until Sim().ActiveWindow = EyeView
                       AppActivate("Microsoft Flight Simulator X")
                       SendKeys.SendWait("^{TAB}")
                       Application.DoEvents()
                   Loop
               End Sub)
            Ui(Sub() Program.SelectMain())
            Assert.True(WaitUntil(Function() Sim().ActiveWindow = 1), "from view " & EyeView)
        Next
    End Sub

    <Fact>
    Public Sub ClickPointsFollowTheSimulatorWindowForEachFormat()
        Start()
        Ui(Sub()
               Dim Bounds As Rectangle = Sim().RectangleToScreen(Sim().ClientRectangle)
               Program.Mode3D = 0
               Program.UpdateClickCoords()
               Assert.Equal(New Point(Bounds.Left + Bounds.Width / 4, Bounds.Top + Bounds.Height * 3 / 4), Program.ViewPointL)
               Assert.Equal(New Point(Bounds.Left + Bounds.Width * 3 / 4, Bounds.Top + Bounds.Height * 3 / 4), Program.ViewPointR)
               For Each Format As Integer In {1, 2}
                   Program.Mode3D = Format
                   Program.UpdateClickCoords()
                   Assert.Equal(New Point(Bounds.Left + Bounds.Width / 4, Bounds.Top + Bounds.Height / 4), Program.ViewPointL)
                   Assert.Equal(New Point(Bounds.Left + Bounds.Width / 4, Bounds.Top + Bounds.Height * 3 / 4), Program.ViewPointR)
               Next
               ' Without the simulator's window the points stay.
               Program.hwndFSX = IntPtr.Zero
               Program.Mode3D = 0
               Program.UpdateClickCoords()
               Assert.Equal(New Point(Bounds.Left + Bounds.Width / 4, Bounds.Top + Bounds.Height / 4), Program.ViewPointL)
           End Sub)
    End Sub
End Class
