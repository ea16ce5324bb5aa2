Imports System.IO

''' <summary>
''' The rules under the offsets: BuildFLT's eye windows, ReadCamSP reading them back, the
''' per-aircraft override and the Aircraft3D.CFG round trip, on a flight in a folder of its own.
''' </summary>
Public Class OffsetRulesTests
    Implements IDisposable
    ''' <summary>
    ''' Each test instance gets its own temporary folder, so flights and CFG files never mix;
    ''' Dispose deletes the folder with all it holds.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "FSXNative3D.Tests." & Guid.NewGuid().ToString("N"))
    Private ReadOnly Program As frmMain

    Public Sub New()
        Directory.CreateDirectory(Folder)
        File.Copy(Path.Combine(RunPath, "3DCamera_Defaults.CFG"), Path.Combine(Folder, "3DCamera_Defaults.CFG"))
        File.Copy(Path.Combine(RunPath, "Sample1.FLT"), Path.Combine(Folder, "Current3D.FLT"))
        Program = Ui(Function() New frmMain())
        Ui(Sub()
               ' RunPath is set before ReadCameras, so the camera files are read from this folder
               ' and not from the test run's folder.
               Program.RunPath = Folder
               Program.ReadCameras()
               ' These are the places BuildFLT writes for the eye windows: side by side, left from
               ' 0 and right from 4096, each 4096 wide and 6144 high.
               Program.UniCoordStr_Left = "ScreenUniCoords=0, 0, 4096, 6144"
               Program.UniCoordStr_Right = "ScreenUniCoords=4096, 0, 4096, 6144"
               ' Cam_Current takes the user cameras for indices 0 to 4, as it would before any
               ' per-aircraft override.
               For i = 0 To 4
                   Program.Cam_Current(i) = Program.Cam_User(i)
               Next
           End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ui(Sub() Program.Dispose())
        Directory.Delete(Folder, True)
    End Sub

    Private Function Flight() As String
        ' Carriage returns are dropped, so the expected texts can use vbLf whatever line ending
        ' the file has.
        Return File.ReadAllText(Path.Combine(Folder, "Current3D.FLT")).Replace(vbCr, "")
    End Function

    <Fact>
    Public Sub BuildFLTWritesTheEyeWindowsOnceWithTheirOffsets()
        ' BuildFLT runs twice, and the counts below show that the second run replaces the eye
        ' windows and does not add another pair.
        Ui(Sub() Program.BuildFLT())
        Ui(Sub() Program.BuildFLT())
        Dim Text As String = Flight()
        ' Splitting on a header gives one part more than it has matches, so subtracting one counts
        ' them.
        Assert.Equal(1, Text.Split({"[Window.2]"}, StringSplitOptions.None).Length - 1)
        Assert.Equal(1, Text.Split({"[Window.3]"}, StringSplitOptions.None).Length - 1)
        ' Both windows come before [EFIS], so each window's text is cut from its header up to the
        ' next one.
        Assert.True(Text.IndexOf("[Window.3]") < Text.IndexOf("[EFIS]"))
        Dim Left As String = Text.Substring(Text.IndexOf("[Window.2]"), Text.IndexOf("[Window.3]") - Text.IndexOf("[Window.2]"))
        Dim Right As String = Text.Substring(Text.IndexOf("[Window.3]"), Text.IndexOf("[EFIS]") - Text.IndexOf("[Window.3]"))
        Assert.Contains("ScreenUniCoords=0, 0, 4096, 6144" & vbLf, Left)
        Assert.Contains("ScreenUniCoords=4096, 0, 4096, 6144" & vbLf, Right)
        ' Not a spot camera: translation and rotation, the left one zero.
        Assert.Contains("Guid=" & ProgramTest.VC & vbLf & "Zoom=0.7" & vbLf & "Translation=0, 0, 0" & vbLf & "Rotation=0, 0, 0" & vbLf & vbLf, Left)
        ' The right eye differs only in Translation: the single value 0.065 in place of three
        ' zeros.
        Assert.Contains("Guid=" & ProgramTest.VC & vbLf & "Zoom=0.7" & vbLf & "Translation=0.065" & vbLf & "Rotation=0, 0, 0" & vbLf & vbLf, Right)
        ' A spot camera: chase keys instead of a rotation.
        Assert.Contains("Guid=" & ProgramTest.Spot & vbLf & "Zoom=0.7" & vbLf & "Translation=0, 0, 0" & vbLf & "ChaseDirection=-0" & vbLf & "ChaseDistance=20" & vbLf & "ChaseAltitude=3" & vbLf & vbLf, Left)
        ' ChaseDirection is -0 on the left and 1.5 on the right, and Translation is a single 0.
        Assert.Contains("Guid=" & ProgramTest.Spot & vbLf & "Zoom=0.7" & vbLf & "Translation=0" & vbLf & "ChaseDirection=1.5" & vbLf & "ChaseDistance=20" & vbLf & "ChaseAltitude=3" & vbLf & vbLf, Right)
    End Sub

    <Fact>
    Public Sub ReadCamSPReadsBackWhatBuildFLTWrote()
        Ui(Sub() Program.BuildFLT())
        Ui(Sub()
               ' ReadCamSP parses the flight written above: the right window into Cam_This, the
               ' left into Cam_This_Left, plus the aircraft name. The left's "0, 0, 0" comes back
               ' as "0".
               Program.ReadCamSP()
               Assert.Equal("0.065", Program.Cam_This(1).Translation)
               Assert.Equal(1.5F, Program.Cam_This(2).ChaseDirection)
               Assert.Equal("0", Program.Cam_This_Left(1).Translation)
               Assert.Equal(0.7F, Program.Cam_This_Left(3).Zoom)
               Assert.Equal("Mooney Bravo", Program.ACName)
           End Sub)
    End Sub

    <Fact>
    Public Sub AircraftOffsetsOverrideTheUserOnesForThatAircraftOnly()
        ' Each line is aircraft, camera title, guid, zoom, translation and then more values. Only
        ' the Mooney Bravo line matches the flight's aircraft.
        File.WriteAllText(Path.Combine(Folder, "Aircraft3D.CFG"), "Mooney Bravo,Virtual Cockpit," & ProgramTest.VC & ",0.5,0.08,0,0,0,0" & vbCrLf & "Beech Baron 58,Spot," & ProgramTest.Spot & ",0.6,0,,2.5,20,3" & vbCrLf)
        Ui(Sub()
               Program.ReadACcfg()
               ' Mooney Bravo's Virtual Cockpit line goes over Cam_Current(1), giving zoom 0.5 and
               ' translation "0.08". Cam_Current(2) keeps the user ChaseDirection of 1.5, because
               ' the Spot line is for Beech Baron 58.
               Program.GetACName()
               Assert.Equal("Mooney Bravo", Program.ACName)
               Assert.Equal(0.5F, Program.Cam_Current(1).Zoom)
               Assert.Equal("0.08", Program.Cam_Current(1).Translation)
               Assert.Equal(1.5F, Program.Cam_Current(2).ChaseDirection)
           End Sub)
    End Sub

    <Fact>
    Public Sub AircraftFileRoundTrip()
        ' One line has an empty sixth field and the other a translation of 3.5. Reading and then
        ' saving must give the same text back, with line order and the empty field kept.
        Dim Lines As String = "Beech Baron 58,Spot," & ProgramTest.Spot & ",0.6,0,,2.5,20,3" & vbLf & "Mooney Bravo,Nearest Tower,{60BC0819-BD04-4AF6-8954-8FC8AA3545FF},1,3.5,0,0,0,0" & vbLf
        File.WriteAllText(Path.Combine(Folder, "Aircraft3D.CFG"), Lines)
        Ui(Sub()
               Program.ReadACcfg()
               Program.SaveACcfg()
           End Sub)
        ' Compared without carriage returns, so either line ending passes.
        Assert.Equal(Lines, File.ReadAllText(Path.Combine(Folder, "Aircraft3D.CFG")).Replace(vbCr, ""))
    End Sub
End Class
