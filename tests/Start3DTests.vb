Imports System.IO

''' <summary>
''' Start 3D lays out the eye views for the format, with the mode's FOV file and the
''' offsets in the right eye's window; Stop 3D puts the standard FOV back.
''' </summary>
Public Class Start3DTests
    Inherits ProgramTest

    <Fact>
    Public Sub SideBySideFromTheSimulatorsMenu()
        Start()
        ' FullScreen is read before Start 3D, so the check below can tell whether Alt+Enter was
        ' sent, whatever state the simulator began in.
        Dim WasFull As Boolean = Ui(Function() Sim().FullScreen)
        Start3D(Program)
        Dim Flight As String = FileText("Current3D.FLT")
        ' Side by side: both eyes are 4096 wide, half of the 8192 that a top and bottom window
        ' spans, and 6144 high.
        Assert.Contains("[Window.2]", Flight)
        Assert.Contains("ScreenUniCoords=0, 0, 4096, 6144", Flight)
        Assert.Contains("ScreenUniCoords=4096, 0, 4096, 6144", Flight)
        Assert.Equal(FileText("SBS_fsxFOV.ini"), FileText("fsxFOV.ini"))
        ' fsxfov3.exe prints the FOV keys of the fsxFOV.ini it finds; SBS_fsxFOV.ini gives a wFOV
        ' of 500.
        Assert.Contains("wFOV = 500", RunFOVTool())
        Ui(Sub()
               ' Auto full screen: Alt+Enter once.
               Assert.NotEqual(WasFull, Sim().FullScreen)
               ' After the switch the simulator covers the first screen's bounds.
               Assert.Equal(Screen.AllScreens(0).Bounds, Sim().Bounds)
               Assert.Equal(VC, Sim().CameraOf(2))
               Assert.Equal("Mooney Bravo", Program.txtAircraft.Text)
           End Sub)
        ' The right eye's window takes the user offsets (the defaults here), the left none.
        Dim Right As String = Flight.Substring(Flight.IndexOf("[Window.3]"))
        Dim Left As String = Flight.Substring(Flight.IndexOf("[Window.2]"), Flight.IndexOf("[Window.3]") - Flight.IndexOf("[Window.2]"))
        Assert.Contains("Guid=" & VC & vbLf & "Zoom=0.7" & vbLf & "Translation=0.065", Right.Replace(vbCr, ""))
        Assert.Contains("Guid=" & VC & vbLf & "Zoom=0.7" & vbLf & "Translation=0, 0, 0", Left.Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub TopAndBottomWindowedFromTheProgramsList()
        ' 3DFormat=1 is top and bottom in a window. List item 0 starts 3D, and the wait covers the
        ' right eye getting its camera.
        WriteFile("FSXNative3D.CFG", "3DFormat=1" & vbCrLf & "3DScreen=0" & vbCrLf & "SelectByClick=0" & vbCrLf & "DelayFactor=100" & vbCrLf & "HeadTracking=0" & vbCrLf & "BorderThreshold=30" & vbCrLf & "Previous3DView=" & vbCrLf)
        Start()
        Dim WasFull As Boolean = Ui(Function() Sim().FullScreen)
        ListCommand(Program, 0)
        Assert.True(WaitUntil(Function() Program.On3D AndAlso Sim().CameraOf(3) <> ""))
        Pause(3)
        ' Top and bottom: the top eye starts at 0, 0 and spans the full 8192 width.
        Assert.Contains("ScreenUniCoords=0, 0, 8192, ", FileText("Current3D.FLT"))
        Assert.Equal(FileText("TB_fsxFOV.ini"), FileText("fsxFOV.ini"))
        Assert.Contains("FOV = 500", RunFOVTool())
        ' The windowed format stays in a window.
        Ui(Sub() Assert.Equal(WasFull, Sim().FullScreen))
    End Sub

    <Fact>
    Public Sub FullScreenTopAndBottomUnlessAutoFullScreenIsOff()
        WriteFile("FSXNative3D.CFG", "3DFormat=2" & vbCrLf & "3DScreen=0" & vbCrLf & "SelectByClick=0" & vbCrLf & "DelayFactor=100" & vbCrLf & "HeadTracking=0" & vbCrLf & "BorderThreshold=30" & vbCrLf & "Previous3DView=" & vbCrLf)
        Start()
        ' Checking chkOverrideAltEnter turns auto full screen off, so even the full-screen format
        ' leaves FullScreen as it was.
        ClickOn(Program, Program.chkOverrideAltEnter)
        Dim WasFull As Boolean = Ui(Function() Sim().FullScreen)
        Start3D(Program)
        ' Format 2: the bottom eye starts at 3072 and is 3072 high, half of 6144.
        Assert.Contains("ScreenUniCoords=0, 3072, 8192, 3072", FileText("Current3D.FLT"))
        Assert.Equal(FileText("TB_fsxFOV.ini"), FileText("fsxFOV.ini"))
        Ui(Sub() Assert.Equal(WasFull, Sim().FullScreen))
    End Sub

    <Fact>
    Public Sub StopPutsTheStandardFieldOfViewBack()
        Start()
        Start3D(Program)
        SimMenu("Add-ons", "Stop 3D")
        Assert.True(WaitUntil(Function() Not Program.On3D))
        Assert.Equal(FileText("Standard_FSXFOV.ini"), FileText("fsxFOV.ini"))
        ' Stop 3D copies Standard_FSXFOV.ini back, so the tool reports FOV and wFOV of 1000, in
        ' that order.
        Assert.Contains("FOV = 1000" & vbLf & "wFOV = 1000", RunFOVTool().Replace(vbCr, ""))
        ' Stopping also turns linking off.
        Ui(Sub() Assert.False(Sim().Linked))
    End Sub

    ''' <summary>What the FOV tool applies with the fsxFOV.ini that the program left.</summary>
    Private Function RunFOVTool() As String
        Dim Tool As New Process()
        ' The tool runs under mono with its path in quotes, so a RunPath with spaces stays one
        ' argument. Its output is redirected so that it can be read here.
        Tool.StartInfo = New ProcessStartInfo("mono", """" & Path.Combine(RunPath, "fsxfov3.exe") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Tool.Start()
        ' All output is read before WaitForExit, so the tool cannot stall on a full output pipe
        ' while the test waits.
        Dim Output As String = Tool.StandardOutput.ReadToEnd()
        Tool.WaitForExit()
        Return Output
    End Function
End Class
