''' <summary>
''' Closing the program, and the simulator quitting. The simulator stays closed, so these run last.
''' </summary>
Public Class CloseTests
    Inherits ProgramTest

    <Fact>
    Public Sub A_ClosingRemovesTheMenuAndRestoresTheStandardFieldOfView()
        Start()
        Start3D(Program)
        CloseProgram(Program)
        ' Closing with 3D on removes every menu item the program added and puts
        ' Standard_FSXFOV.ini's text back into fsxFOV.ini.
        Ui(Sub() Assert.Empty(Sim().MenuItems))
        Assert.Equal(FileText("Standard_FSXFOV.ini"), FileText("fsxFOV.ini"))
    End Sub

    <Fact>
    Public Sub B_QuittingSimulatorDisconnects()
        Start()
        Ui(Sub() Sim().Close())
        Assert.True(WaitUntil(Function() Program.ConnectSimconnect.Text = "Simconnect Disconnected"))
        ' Two clicks while the simulator is gone: neither one connects, so the label stays Tomato
        ' and fsx_simconnect stays Nothing.
        ClickOn(Program, Program.ConnectSimconnect)
        ClickOn(Program, Program.ConnectSimconnect)
        Ui(Sub()
               Assert.Equal("Simconnect Disconnected", Program.ConnectSimconnect.Text)
               Assert.Equal(Color.Tomato, Program.ConnectSimconnect.BackColor)
               Assert.Null(Program.fsx_simconnect)
           End Sub)
    End Sub
End Class
