''' <summary>In 3D a camera change or zoom made in one eye view is applied to both, once.</summary>
Public Class BothEyeViewsTests
    Inherits ProgramTest

    <Fact>
    Public Sub CameraChangeInOneEyeViewReachesTheOther()
        Start()
        Start3D(Program)
        Ui(Sub() Sim().Press("VIEW_CAMERA_SELECT_8"))
        Assert.True(WaitUntil(Function() Sim().CameraOf(2) = Spot AndAlso Sim().CameraOf(3) = Spot))
    End Sub

    <Fact>
    Public Sub ZoomInOneEyeViewReachesTheOtherOnce()
        Start()
        Start3D(Program)
        Dim LeftZoom As Single = Ui(Function() Sim().ZoomOf(2))
        Ui(Sub() Sim().Press("ZOOM_IN"))
        Assert.True(WaitUntil(Function() Sim().ZoomOf(2) > LeftZoom))
        ' The program's own zoom events come back; they must not zoom again.
        Pause(6)
        Ui(Sub() Assert.Equal(CSng(Math.Round(LeftZoom * 1.25, 3)), Sim().ZoomOf(2)))
    End Sub

    <Fact>
    Public Sub ChangesFollowAgainAfterOnesMadeWhileTheSimulatorsWindowIsGone()
        Start()
        Start3D(Program)
        ' No window has the simulator's title, so the program cannot bring it forward.
        Ui(Sub() Sim().Text = "")
        Ui(Sub() Sim().Press("ZOOM_IN"))
        Ui(Sub() Sim().Press("VIEW_CAMERA_SELECT_8"))
        Assert.True(WaitUntil(Function() Errors.OfType(Of ArgumentException).Count = 2))
        Ui(Sub()
               Sim().Text = "Microsoft Flight Simulator X"
               Errors.Clear()
           End Sub)
        Pause(5)
        Dim LeftZoom As Single = Ui(Function() Sim().ZoomOf(2))
        Ui(Sub() Sim().Press("ZOOM_IN"))
        Assert.True(WaitUntil(Function() Sim().ZoomOf(2) > LeftZoom))
        Pause(5)
        Ui(Sub() Sim().Press("VIEW_CAMERA_SELECT_8"))
        Assert.True(WaitUntil(Function() Sim().CameraOf(2) = Spot))
    End Sub

    <Fact>
    Public Sub NothingFollowsWhileAChangeIsInProgressOrOutside3D()
        Start()
        Start3D(Program)
        Ui(Sub() Program.ViewChangeInProgress = True)
        Ui(Sub() Sim().Press("VIEW_CAMERA_SELECT_8"))
        Pause(3)
        Ui(Sub() Assert.Equal(VC, Sim().CameraOf(2)))
        Ui(Sub()
               Program.ViewChangeInProgress = False
               Program.On3D = False
           End Sub)
        Ui(Sub() Sim().Press("VIEW_CAMERA_SELECT_8"))
        Pause(3)
        Ui(Sub() Assert.Equal(VC, Sim().CameraOf(2)))
        ' "Resume 3D Controls without Setup" turns following back on.
        ClickOn(Program, Program.cmdResume)
        Ui(Sub() Sim().Press("VIEW_CAMERA_SELECT_8"))
        Assert.True(WaitUntil(Function() Sim().CameraOf(2) = Spot))
    End Sub
End Class
