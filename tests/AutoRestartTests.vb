''' <summary>3D restarts by itself when another aircraft is loaded, unless told not to.</summary>
Public Class AutoRestartTests
    Inherits ProgramTest

    ''' <summary>
    ''' After Sample Flight 2 swaps the aircraft to Beech Baron 58, 3D comes back without a click:
    ''' view 3 gets a camera again and Current3D.FLT holds [Window.3] once more.
    ''' </summary>
    <Fact>
    Public Sub AnotherAircraftRestarts3D()
        Start()
        Start3D(Program)
        SimMenu("Flight", "Load Sample Flight 2")
        Assert.True(WaitUntil(Function() Sim().Aircraft = "Beech Baron 58" AndAlso Sim().CameraOf(3) <> ""))
        Assert.True(WaitUntil(Function() Program.txtAircraft.Text = "Beech Baron 58"))
        Assert.Contains("[Window.3]", FileText("Current3D.FLT"))
    End Sub

    <Fact>
    Public Sub NoRestartWhenTheBoxIsChecked()
        Start()
        Start3D(Program)
        ClickOn(Program, Program.chkOverrideACDetection)
        SimMenu("Flight", "Load Sample Flight 2")
        ' Six seconds later the new aircraft is in, but view 3 still has no camera, so no restart
        ' took place.
        Pause(6)
        Ui(Sub()
               Assert.Equal("Beech Baron 58", Sim().Aircraft)
               Assert.Equal("", Sim().CameraOf(3))
           End Sub)
    End Sub
End Class
