Imports System.IO

''' <summary>The calibration tab, the user and per-aircraft offsets.</summary>
Public Class CalibrationTests
    Inherits ProgramTest

    <Fact>
    Public Sub GridShowsUserOrDefaultValues()
        ' The user file differs from the defaults only where Zoom=0.7 becomes 0.9, so the first
        ' row's zoom cell shows which file the grid reads.
        WriteFile("3DCamera_User.CFG", FileText("3DCamera_Defaults.CFG").Replace("Zoom=0.7", "Zoom=0.9"))
        Start()
        Ui(Sub()
               ' Column 1 holds the stored value and stays read-only; column 2 is the one the user
               ' may edit.
               Assert.Equal(0.9F, Program.camsGrid.Rows(0).Cells(1).Value)
               Assert.True(Program.camsGrid.Columns(1).ReadOnly)
               Assert.False(Program.camsGrid.Columns(2).ReadOnly)
           End Sub)
        ' With Show Default chosen, the same cell falls back to the defaults' 0.7. Numbers come
        ' back as Single, but the translation in column 3 stays the text "0.065".
        ClickOn(Program, Program.optShowDefault)
        Ui(Sub()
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
        ' The zoom is read after the pause, so the change has settled in view 3 before it is
        ' compared with the grid.
        Dim RightZoom As Single = Ui(Function() Sim().ZoomOf(3))
        ' Blanking the aircraft box lets the wait below show that Read Current Offsets filled it
        ' in again.
        Ui(Sub() Program.txtAircraft.Text = "")
        ClickOn(Program, Program.cmdReadOffsets)
        Assert.True(WaitUntil(Function() Program.txtAircraft.Text = "Mooney Bravo"))
        Ui(Sub()
               ' Column 2 shows the zoom that view 3 has in the simulator, and column 4 its
               ' translation, still the default "0.065".
               Assert.Equal(RightZoom, Program.camsGrid.Rows(0).Cells(2).Value)
               Assert.Equal("0.065", Program.camsGrid.Rows(0).Cells(4).Value)
           End Sub)
    End Sub

    <Fact>
    Public Sub ReadCurrentOffsetsOutside3DEnds()
        Start()
        Dim Shown As String = Ui(Function() Program.txtAircraft.Text)
        ClickOn(Program, Program.cmdReadOffsets)
        ' The saved flight has no left eye view ([Window.2]), so there is nothing to read.
        Pause(4)
        ' The aircraft box is unchanged, so the read ended before it filled in anything.
        Ui(Sub() Assert.Equal(Shown, Program.txtAircraft.Text))
    End Sub

    <Fact>
    Public Sub FlaggedOffsetsAreSavedAndUsedByTheNextStart()
        Start()
        Start3D(Program)
        SimMenu("Add-ons", "Zoom R View In")
        ' One Zoom R View In multiplies the right eye's zoom of 0.7 by 1.25, which gives 0.875.
        Assert.True(WaitUntil(Function() Sim().ZoomOf(3) = 0.875F))
        ClickOn(Program, Program.cmdReadOffsets)
        Assert.True(WaitUntil(Function() Program.camsGrid.Rows(0).Cells(2).Value = 0.875F))
        ' Double-clicks on Virtual Cockpit's "Save To" cycle it: blank, User, Aircraft, blank.
        For Each Expected As String In {"User", "Aircraft", "", "User"}
            SaveToDoubleClick()
            ' The message names the expected value, so a failure shows at which step the cycle
            ' went wrong.
            Assert.True(WaitUntil(Function() Program.camsGrid.Rows(0).Cells(9).Value = Expected, 5), "not " & Expected)
        Next
        ClickOn(Program, Program.cmdSaveUserOffsets)
        Assert.True(WaitUntil(Function() File.Exists(Path.Combine(RunPath, "3DCamera_User.CFG"))))
        ' The loop ends on User, so the Virtual Cockpit row goes to 3DCamera_User.CFG with
        ' Zoom=0.875. Carriage returns are removed first, so the check holds for either line
        ' ending.
        Assert.Contains("Title=Virtual Cockpit" & vbLf & "Guid=" & VC & vbLf & "Zoom=0.875" & vbLf, FileText("3DCamera_User.CFG").Replace(vbCr, ""))

        ' Per aircraft, over the user offsets.
        SimMenu("Add-ons", "Zoom R View In")
        ' A second zoom in: 0.875 × 1.25 = 1.09375, which is held as 1.094.
        Assert.True(WaitUntil(Function() Sim().ZoomOf(3) = 1.094F))
        ClickOn(Program, Program.cmdReadOffsets)
        Assert.True(WaitUntil(Function() Program.camsGrid.Rows(0).Cells(2).Value = 1.094F))
        ' Two double-clicks land on Aircraft, so the column starts blank again after the new read.
        SaveToDoubleClick()
        SaveToDoubleClick()
        Assert.True(WaitUntil(Function() Program.camsGrid.Rows(0).Cells(9).Value = "Aircraft", 5))
        ClickOn(Program, Program.cmdSaveUserOffsets)
        Assert.True(WaitUntil(Function() File.Exists(Path.Combine(RunPath, "Aircraft3D.CFG"))))
        ' An Aircraft3D.CFG line begins with the aircraft, the camera title and its guid, followed
        ' by the zoom and the translation.
        Assert.StartsWith("Mooney Bravo,Virtual Cockpit," & VC & ",1.094,0.065,", FileText("Aircraft3D.CFG"))

        ' Deleting the flight first means that the file the wait finds was written by this Start
        ' 3D. Its right eye has the aircraft zoom 1.094 in place of the user's 0.875.
        DeleteFiles("Current3D.FLT")
        SimMenu("Add-ons", "Start 3D")
        Assert.True(WaitUntil(Function() File.Exists(Path.Combine(RunPath, "Current3D.FLT")) AndAlso FileText("Current3D.FLT").Replace(vbCr, "").Contains("Zoom=1.094" & vbLf & "Translation=0.065")))
    End Sub

    ''' <summary>A double-click with the mouse on Virtual Cockpit's "Save To".</summary>
    Private Sub SaveToDoubleClick()
        ' Targets the Save To cell, column 9, of row 0, the Virtual Cockpit row.
        ClickOn(Program, Program.camsGrid, Function() Program.camsGrid.GetCellDisplayRectangle(9, 0, False), 2)
    End Sub

    <Fact>
    Public Sub RevertPutsTheDefaultsBack()
        ' Any text that differs from the defaults will do; the file must end up with the same text
        ' as 3DCamera_Defaults.CFG.
        WriteFile("3DCamera_User.CFG", "changed")
        Start()
        Ui(Sub() Program.tabMain.SelectedTab = Program.TabPage3)
        ' The click is begun and not awaited, so that AnswerBox can then answer the Confirm
        ' Over-Write box it opens.
        UiBegin(Sub() Program.cmdRestoreDefaultOffsets.PerformClick())
        AnswerBox("Confirm Over-Write", "Yes")
        Assert.True(WaitUntil(Function() FileText("3DCamera_User.CFG") = FileText("3DCamera_Defaults.CFG")))
    End Sub

    <Fact>
    Public Sub MalformedAircraftLineIsReportedAndSkipped()
        ' The first line has only two fields; the second is complete, and its last field is the
        ' chase altitude of 4.
        WriteFile("Aircraft3D.CFG", "Mooney Bravo,Spot" & vbCrLf & "Mooney Bravo,Spot,{BCA3FDD1-FB83-4BBA-8407-4922A7F0D00C},0.5,0,,2,20,4" & vbCrLf)
        StartBehindABox("", "OK")
        Ui(Sub()
               ' Only the complete line counts, and it becomes ACView(0).
               Assert.Equal(1, Program.ACDefCount)
               Assert.Equal(4.0F, Program.ACView(0).ChaseAltitude)
           End Sub)
    End Sub
End Class
