''' <summary>Connecting and disconnecting by clicking the status label.</summary>
Public Class ConnectionTests
    Inherits ProgramTest

    <Fact>
    Public Sub ClickingTheLabelDisconnectsAndConnectsAgain()
        Start()
        ' A click while connected disconnects: the label turns Tomato and the simulator's menu
        ' loses every item the program added.
        ClickOn(Program, Program.ConnectSimconnect)
        Assert.True(WaitUntil(Function() Program.ConnectSimconnect.Text = "Simconnect Disconnected"))
        Ui(Sub()
               Assert.Equal(Color.Tomato, Program.ConnectSimconnect.BackColor)
               Assert.Empty(Sim().MenuItems)
           End Sub)
        ClickOn(Program, Program.ConnectSimconnect)
        Assert.True(WaitUntil(Function() Program.ConnectSimconnect.Text = "Simconnect Connected"))
        ' Connecting again adds the items back in lstMenu's order, the order that lets a list
        ' place give the same command.
        Ui(Sub() Assert.Equal(Program.lstMenu.Items.Cast(Of String), Sim().MenuItems))
    End Sub
End Class
