Imports System.IO

''' <summary>The start, and the setup tab saved to FSXNative3D.CFG.</summary>
Public Class StartTests
    Inherits ProgramTest

    <Fact>
    Public Sub StartAppliesPreferencesListsScreensConnectsAndFillsTheMenuList()
        ' The test class's constructor deletes FSXNative3D.CFG, so this file is the one the
        ' program reads at start; the assertions below expect 3DFormat=1 to check optTBWin and
        ' DelayFactor=150 to set ScrollDelay to 150.
        WriteFile("FSXNative3D.CFG", "3DFormat=1" & vbCrLf & "3DScreen=0" & vbCrLf & "SelectByClick=1" & vbCrLf & "DelayFactor=150" & vbCrLf & "HeadTracking=0" & vbCrLf & "BorderThreshold=40" & vbCrLf & "Previous3DView=" & vbCrLf)
        Start()
        Ui(Sub()
               Assert.True(Program.optTBWin.Checked)
               Assert.True(Program.optSelectByClick.Checked)
               Assert.Equal(150, Program.ScrollDelay.Value)
               Assert.Equal(40, Program.BorderThreshold)
               Assert.True(Program.opt3DScn0.Checked)
               Dim Scn As Rectangle = Screen.AllScreens(0).Bounds
               Assert.Equal(Scn.Width & vbCrLf & "x" & vbCrLf & Scn.Height, Program.Screen0.Text)
               Assert.Equal("Screen & Misc Setup", Program.tabMain.SelectedTab.Text)
               Assert.Equal(Color.LightGreen, Program.ConnectSimconnect.BackColor)
               Assert.Equal(Sim().MenuItems, Program.lstMenu.Items.Cast(Of String).ToArray())
               Assert.Equal(11, Program.lstMenu.Items.Count)
               Assert.Equal("Virtual Cockpit", Program.camsGrid.Rows(0).Cells(0).Value)
           End Sub)
        ' After start, the test expects fsxFOV.ini to hold the same text as Standard_FSXFOV.ini.
        Assert.Equal(FileText("Standard_FSXFOV.ini"), FileText("fsxFOV.ini"))
    End Sub

    <Fact>
    Public Sub OutOfRangeDelayAndThresholdFallBack()
        ' DelayFactor=999 and BorderThreshold=5 are out of range, so the test expects the defaults
        ' of 100 and 30 instead.
        WriteFile("FSXNative3D.CFG", "3DFormat=0" & vbCrLf & "3DScreen=0" & vbCrLf & "SelectByClick=0" & vbCrLf & "DelayFactor=999" & vbCrLf & "HeadTracking=1" & vbCrLf & "BorderThreshold=5" & vbCrLf & "Previous3DView=" & vbCrLf)
        Start()
        Ui(Sub()
               Assert.Equal(100, Program.DelayFactor)
               Assert.Equal(30, Program.BorderThreshold)
               Assert.Equal(CheckState.Checked, Program.chkUsingHeadTracking.CheckState)
           End Sub)
    End Sub

    <Fact>
    Public Sub MissingFOVToolIsReported()
        Dim Tool As String = Path.Combine(RunPath, "fsxfov3.exe")
        ' The tool is renamed so that start cannot find it; the Finally block renames it back so
        ' that the tests that run after this one still find it.
        File.Move(Tool, Tool & ".away")
        Try
            ' The box opens during start on the UI thread, so the program is started without
            ' waiting, and the box is answered.
            StartBehindABox("Missing FSXFOV3.exe", "Cancel")
        Finally
            File.Move(Tool & ".away", Tool)
        End Try
    End Sub

    <Fact>
    Public Sub SetupChangesAreSavedAndRestoredAtTheNextStart()
        Start()
        ' The second screen's option, hidden with the test run's one screen, chosen as a click does.
        Ui(Sub() Program.opt3DScn1.Checked = True)
        ' optTBFull is saved as 3DFormat=2, as the assertion below checks.
        ClickOn(Program, Program.optTBFull)
        ClickOn(Program, Program.chkUsingHeadTracking)
        ' Head tracking selects views by Ctrl+Tab; selecting by click clears head tracking.
        Ui(Sub() Assert.True(Program.optSelectByCtrlTab.Checked))
        ClickOn(Program, Program.optSelectByClick)
        Ui(Sub() Assert.False(Program.chkUsingHeadTracking.Checked))
        ' Checking head tracking again switches the selection back to Ctrl+Tab, so the file reads
        ' SelectByClick=0.
        ClickOn(Program, Program.chkUsingHeadTracking)
        ' Removing the carriage returns lets the expected text use plain vbLf line breaks.
        Assert.StartsWith("3DFormat=2" & vbLf & "3DScreen=1" & vbLf & "SelectByClick=0", FileText("FSXNative3D.CFG").Replace(vbCr, ""))
        ' The first screen again, with the mouse.
        ClickOn(Program, Program.opt3DScn0)
        ' The file may not be written yet, so this polls for up to 5 seconds.
        Assert.True(WaitUntil(Function() FileText("FSXNative3D.CFG").Contains("3DScreen=0"), 5))
        CloseProgram(Program)

        ' This second start reads the file that the first start saved, because the files are
        ' deleted only once per test.
        Start()
        Ui(Sub()
               Assert.True(Program.optTBFull.Checked)
               Assert.True(Program.optSelectByCtrlTab.Checked)
               Assert.Equal(CheckState.Checked, Program.chkUsingHeadTracking.CheckState)
               ' btn3D stands over the chosen 3D screen.
               Assert.Equal(Program.Screen0.Left - 7, Program.btn3D.Left)
           End Sub)
    End Sub

    <Fact>
    Public Sub DelayFactorIsSavedOnceScrollingPauses()
        Start()
        ' The scroll bar's right arrow.
        ClickOn(Program, Program.ScrollDelay, Function() New Rectangle(Program.ScrollDelay.Width - 10, 0, 10, Program.ScrollDelay.Height))
        ' With no saved file, the delay starts at 100, and one arrow click raises it to 101.
        Ui(Sub() Assert.Equal("101%", Program.lblDelayFactor.Text))
        ' The save comes only after scrolling pauses, so the file may not exist yet; this polls
        ' for up to 10 seconds.
        Assert.True(WaitUntil(Function() File.Exists(Path.Combine(RunPath, "FSXNative3D.CFG")) AndAlso FileText("FSXNative3D.CFG").Contains("DelayFactor=101"), 10))
    End Sub
End Class
