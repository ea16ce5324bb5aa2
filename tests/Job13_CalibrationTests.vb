Imports System.IO

''' <summary>Job 13: the calibration tab, the user and per-aircraft offsets.</summary>
Public Class Job13_CalibrationTests
    Inherits ProgramTest

    <Fact>
    Public Sub GridShowsUserOrDefaultValues()
        WriteFile("3DCamera_User.CFG", FileText("3DCamera_Defaults.CFG").Replace("Zoom=0.7", "Zoom=0.9"))
        Start()
        Ui(Sub()
               Assert.Equal(0.9F, Program.camsGrid.Rows(0).Cells(1).Value)
               Assert.True(Program.camsGrid.Columns(1).ReadOnly)
               Assert.False(Program.camsGrid.Columns(2).ReadOnly)
               Program.optShowDefault.Checked = True
               Assert.Equal(0.7F, Program.camsGrid.Rows(0).Cells(1).Value)
               Assert.Equal("0.065", Program.camsGrid.Rows(0).Cells(3).Value)
               Assert.Equal(3.0F, Program.camsGrid.Rows(1).Cells(7).Value)
           End Sub)
    End Sub

    <Fact>
    Public Sub ReadCurrentOffsetsShowsTheFlightsOffsets()
        Start()
        Start3D(Program)
        Ui(Sub() Sim().Press("ZOOM_OUT"))
        Pause(6)
        Dim RightZoom As Single = Ui(Function() Sim().ZoomOf(3))
        Ui(Sub() Program.txtAircraft.Text = "")
        Raise(Program.cmdReadOffsets, "OnClick")
        Assert.True(WaitUntil(Function() Program.txtAircraft.Text = "Mooney Bravo"))
        Ui(Sub()
               Assert.Equal(RightZoom, Program.camsGrid.Rows(0).Cells(2).Value)
               Assert.Equal("0.065", Program.camsGrid.Rows(0).Cells(4).Value)
           End Sub)
    End Sub

    <Fact>
    Public Sub FlaggedOffsetsAreSavedAndUsedByTheNextStart()
        Start()
        Start3D(Program)
        Ui(Sub() Program.tabMain.SelectedTab = Program.TabPage3)
        ' Double-clicks cycle "Save To": blank, User, Aircraft, blank.
        For Each Expected As String In {"User", "Aircraft", "", "User"}
            Ui(Sub() Program.camsGrid.CurrentCell = Program.camsGrid.Rows(0).Cells(9))
            Ui(Sub() GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Program.camsGrid, {New DataGridViewCellEventArgs(9, 0)}))
            Ui(Sub() Assert.Equal(Expected, Program.camsGrid.Rows(0).Cells(9).Value))
        Next
        ' The Enter keys that the double-clicks send.
        Pause(1)
        Ui(Sub()
               Program.camsGrid.Rows(0).Cells(9).Value = "User"
               Program.camsGrid.Rows(0).Cells(2).Value = "0.8"
               Program.camsGrid.Rows(3).Cells(9).Value = "Aircraft"
               Program.camsGrid.Rows(3).Cells(4).Value = "3.5"
               Program.cmdSaveUserOffsets.PerformClick()
           End Sub)
        Assert.Contains("Title=Virtual Cockpit" & vbLf & "Guid=" & VC & vbLf & "Zoom=0.8" & vbLf, FileText("3DCamera_User.CFG").Replace(vbCr, ""))
        Assert.StartsWith("Mooney Bravo,Nearest Tower,{60BC0819-BD04-4AF6-8954-8FC8AA3545FF},1,3.5,", FileText("Aircraft3D.CFG"))

        SimMenu("Add-ons", "Start 3D")
        Assert.True(WaitUntil(Function() File.Exists(Path.Combine(RunPath, "Current3D.FLT")) AndAlso FileText("Current3D.FLT").Replace(vbCr, "").Contains("Zoom=0.8" & vbLf & "Translation=0.065")))
        Assert.Contains("Guid={60BC0819-BD04-4AF6-8954-8FC8AA3545FF}" & vbLf & "Zoom=1" & vbLf & "Translation=3.5", FileText("Current3D.FLT").Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub RevertPutsTheDefaultsBack()
        WriteFile("3DCamera_User.CFG", "changed")
        Start()
        Ui(Sub() Program.tabMain.SelectedTab = Program.TabPage3)
        UiBegin(Sub() Program.cmdRestoreDefaultOffsets.PerformClick())
        AnswerBox("Confirm Over-Write", "Yes")
        Assert.True(WaitUntil(Function() FileText("3DCamera_User.CFG") = FileText("3DCamera_Defaults.CFG")))
    End Sub

    <Fact>
    Public Sub MalformedAircraftLineIsReportedAndSkipped()
        WriteFile("Aircraft3D.CFG", "Mooney Bravo,Spot" & vbCrLf & "Mooney Bravo,Spot,{BCA3FDD1-FB83-4BBA-8407-4922A7F0D00C},0.5,0,,2,20,4" & vbCrLf)
        StartBehindABox("", "OK")
        Ui(Sub()
               Assert.Equal(1, Program.ACDefCount)
               Assert.Equal(4.0F, Program.ACView(0).ChaseAltitude)
           End Sub)
    End Sub
End Class
