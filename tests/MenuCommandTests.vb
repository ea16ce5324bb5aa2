''' <summary>
''' The simulator menu's commands and the program's list, which gives the same
''' command for the item of the same place.
''' </summary>
Public Class MenuCommandTests
    Inherits ProgramTest

    <Fact>
    Public Sub ShowBringsTheProgramsWindowBack()
        Start()
        Ui(Sub() Assert.Equal(FormWindowState.Minimized, Program.WindowState))
        SimMenu("Add-ons", "Show 3D Window")
        Assert.True(WaitUntil(Function() Program.WindowState = FormWindowState.Normal))
    End Sub

    <Fact>
    Public Sub LinkingOffAndOn()
        Start()
        Start3D(Program)
        SimMenu("Add-ons", "Linking On")
        Assert.True(WaitUntil(Function() Sim().Linked))
        SimMenu("Add-ons", "Linking Off")
        Assert.True(WaitUntil(Function() Not Sim().Linked))
        ListCommand(Program, 4)
        Assert.True(WaitUntil(Function() Sim().Linked))
    End Sub

    <Fact>
    Public Sub SelectEyeViewsByClicking()
        Start()
        Start3D(Program)
        SimMenu("Add-ons", "Select L Eye View")
        Assert.True(WaitUntil(Function() Sim().ActiveWindow = 2))
        SimMenu("Add-ons", "Select R Eye View")
        Assert.True(WaitUntil(Function() Sim().ActiveWindow = 3))
        ListCommand(Program, 6)
        Assert.True(WaitUntil(Function() Sim().ActiveWindow = 2))
    End Sub

    <Fact>
    Public Sub ZoomTheRightViewOnly()
        Start()
        Start3D(Program)
        SimMenu("Add-ons", "Select L Eye View")
        Assert.True(WaitUntil(Function() Sim().ActiveWindow = 2))
        Dim LeftZoom As Single = Ui(Function() Sim().ZoomOf(2))
        Dim RightZoom As Single = Ui(Function() Sim().ZoomOf(3))
        ' The list's "Zoom R View In" (7) selects the right view and zooms it once.
        ListCommand(Program, 7)
        Assert.True(WaitUntil(Function() Sim().ZoomOf(3) > RightZoom))
        Pause(5)
        Ui(Sub()
               Assert.Equal(3, Sim().ActiveWindow)
               Assert.Equal(RightZoom * 1.25F, Sim().ZoomOf(3))
               Assert.Equal(LeftZoom, Sim().ZoomOf(2))
           End Sub)
        ' The list's "Zoom R View Out" (8), then the simulator menu's "Zoom R View In".
        ListCommand(Program, 8)
        Assert.True(WaitUntil(Function() Sim().ZoomOf(3) = RightZoom))
        SimMenu("Add-ons", "Zoom R View In")
        Assert.True(WaitUntil(Function() Sim().ZoomOf(3) > RightZoom))
        Pause(5)
        Ui(Sub() Assert.Equal(LeftZoom, Sim().ZoomOf(2)))
    End Sub

    <Fact>
    Public Sub ResetsOfTheViewWithFocus()
        Start()
        Start3D(Program)
        SimMenu("Add-ons", "Select R Eye View")
        Assert.True(WaitUntil(Function() Sim().ActiveWindow = 3))
        SimMenu("Add-ons", "Zero This Perspective")
        Pause(1)
        ' The right eye's offset is gone from the flight the simulator saves.
        ClickOn(Program, Program.cmdReadOffsets)
        Assert.True(WaitUntil(Function() Program.camsGrid.Rows(0).Cells(4).Value = "0"))
        SimMenu("Add-ons", "Quick VC Reset")
        Assert.True(WaitUntil(Function() Sim().ZoomOf(3) = 1))
    End Sub
End Class
