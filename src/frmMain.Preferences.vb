' Keeps the form's 3D settings and camera offsets in step with text files under RunPath.
' FSXNative3D.CFG holds the display preferences: SavePref writes it in a fixed line order and
' LoadPref reads it back in that same order. Camera edits in camsGrid go to 3DCamera_User.CFG for
' rows marked User, or to Aircraft3D.CFG for rows marked Aircraft, keyed by the name of the loaded
' aircraft. The saved flight Current3D.FLT supplies that name and the active camera. ACView and
' ACDefCount form one shared list that is filled by ReadACcfg, extended by the save button and
' written out by SaveACcfg.
Imports System.IO
Imports Microsoft.FlightSimulator.SimConnect

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Chooses the pixel rows SelectMain samples: 0 compares columns sLeft and sRight at bQuarter,
    ''' and any other value samples column sLeft at tQuarter and at bQuarter.
    ''' </summary>
    Public Mode3D As Integer
    ''' <summary>
    ''' Index 0 to 3 of the checked opt3DScn button; it is written as the 3DScreen line.
    ''' </summary>
    Public DestScn As Integer
    ''' <summary>
    ''' Percentage taken from ScrollDelay; LoadPref keeps a stored value only if it lies in 80 to
    ''' 300, otherwise it uses 100.
    ''' </summary>
    Public DelayFactor As Single
    ''' <summary>
    ''' Pixel coordinates for SelectMain: sLeft and sRight are x positions, and tQuarter and
    ''' bQuarter are the first y of each five-pixel sample.
    ''' </summary>
    Public sLeft, sRight, bQuarter, tQuarter As Integer
    ''' <summary>
    ''' Minimum grey level (0 to 255) a sampled pixel needs to count as a border; LoadPref falls
    ''' back to 30 outside 20 to 255.
    ''' </summary>
    Public BorderThreshold As Integer
    ''' <summary>
    ''' Number of filled entries at the front of ACView; new entries go at index ACDefCount, so the
    ''' array must already have room.
    ''' </summary>
    Public ACDefCount As Integer
    Public ACView() As CameraDef
    Public Cam_User() As CameraDef
    Public Cam_Build() As CameraDef
    Dim OverlaidACName As String

    ''' <summary>
    ''' Grid rows 0 to 3 map to cameras 1 to 4. Column 2 is zoom, 4 is translation, 6 is chase
    ''' direction, 8 is chase altitude, and 9 is the destination (User, Aircraft or blank). Titles
    ''' containing "Spot" use the chase fields and all others use translation.
    ''' </summary>
    Private Sub cmdSaveUserOffsets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveUserOffsets.Click
        Dim i As Integer, MyBuilder As New System.Text.StringBuilder
        Dim FoundInAC As Boolean, ACPos As Integer, UserFound As Boolean
        Dim z As Integer, zx As Integer
        ' Column 9 is matched after Trim and UCase, so " user " and "User" both count as User.
        For i = 1 To 4
            If UCase(Trim(camsGrid.Rows(i - 1).Cells(9).Value)) = "USER" Then
                z = InStr(Cam_Default(i).Title, "Spot")
                If z > 0 Then
                    Cam_Build(i).Title = Cam_Default(i).Title
                    Cam_Build(i).Zoom = camsGrid.Rows(i - 1).Cells(2).Value
                    Cam_Build(i).ChaseDirection = camsGrid.Rows(i - 1).Cells(6).Value
                    Cam_Build(i).ChaseAltitude = camsGrid.Rows(i - 1).Cells(8).Value
                ElseIf z = 0 Then
                    Cam_Build(i).Title = Cam_Default(i).Title
                    Cam_Build(i).Zoom = camsGrid.Rows(i - 1).Cells(2).Value
                    Cam_Build(i).Translation = camsGrid.Rows(i - 1).Cells(4).Value
                End If
                UserFound = True
                Cam_User(i) = Cam_Build(i)
            ElseIf UCase(Trim(camsGrid.Rows(i - 1).Cells(9).Value)) = "AIRCRAFT" Then
                FoundInAC = True
                ' The scan keeps the last entry matching both aircraft name and camera title; -1
                ' means no entry exists yet, so one is appended.
                ACPos = -1
                For zx = 0 To ACDefCount - 1
                    If ACView(zx).ACName = ACName And ACView(zx).Title = Cam_Default(i).Title Then
                        ACPos = zx
                    End If
                Next
                ' Appending grows ACDefCount. For example, with 5 entries the new one lands at
                ' index 5 and the count becomes 6.
                If ACPos = -1 Then
                    ACDefCount += 1
                    ACPos = ACDefCount - 1
                End If
                ACView(ACPos).Guid = Cam_Default(i).Guid
                ACView(ACPos).ACName = ACName
                ACView(ACPos).Title = Cam_Default(i).Title
                ACView(ACPos).Zoom = camsGrid.Rows(i - 1).Cells(2).Value
                z = InStr(Cam_Default(i).Title, "Spot")
                If z > 0 Then
                    ACView(ACPos).ChaseDirection = camsGrid.Rows(i - 1).Cells(6).Value
                    ACView(ACPos).ChaseAltitude = camsGrid.Rows(i - 1).Cells(8).Value
                    ' Only Spot rows refresh Cam_Build here. A non-Spot Aircraft row leaves
                    ' Cam_Build(i) as it was, and that older value is what goes into the user
                    ' file.
                    Cam_Build(i).Title = Cam_Default(i).Title
                    Cam_Build(i).Zoom = camsGrid.Rows(i - 1).Cells(2).Value
                    Cam_Build(i).ChaseDirection = camsGrid.Rows(i - 1).Cells(6).Value
                    Cam_Build(i).ChaseAltitude = camsGrid.Rows(i - 1).Cells(8).Value
                ElseIf z = 0 Then
                    ACView(ACPos).Translation = camsGrid.Rows(i - 1).Cells(4).Value
                End If
            Else
                ' Rows with no destination carry the stored user camera forward, so rewriting the
                ' user file keeps their earlier values.
                Cam_Build(i) = Cam_User(i)
            End If
        Next
        ' The user file is rewritten only if at least one row is User. When it is, all four
        ' cameras are written, with Title, Guid and ChaseDistance always taken from Cam_Default.
        If UserFound = True Then
            For i = 1 To 4
                MyBuilder.Append("Title=" & Cam_Default(i).Title).AppendLine
                MyBuilder.Append("Guid=" & Cam_Default(i).Guid).AppendLine
                MyBuilder.Append("Zoom=" & Cam_Build(i).Zoom).AppendLine
                z = InStr(Cam_Default(i).Title, "Spot")
                If z > 0 Then
                    MyBuilder.Append("Translation=0, 0, 0").AppendLine
                    MyBuilder.Append("ChaseDirection=" & Cam_Build(i).ChaseDirection).AppendLine
                    MyBuilder.Append("ChaseDistance=" & Cam_Default(i).ChaseDistance).AppendLine
                    MyBuilder.Append("ChaseAltitude=" & Cam_Build(i).ChaseAltitude).AppendLine
                ElseIf z = 0 Then
                    ' Only the first translation component is editable; a cell value of 0.06 is
                    ' written as "Translation=0.06, 0, 0".
                    MyBuilder.Append("Translation=" & Cam_Build(i).Translation & ", 0, 0").AppendLine
                    MyBuilder.Append("Rotation=0, 0, 0").AppendLine
                End If
                MyBuilder.AppendLine
            Next i
            Using MyStream = New StreamWriter(RunPath & "\3DCamera_User.CFG", False)
                MyStream.Write(MyBuilder.ToString)
            End Using
        End If
        ' Aircraft entries are saved only when some row targets Aircraft. SetUpGrid then rebuilds
        ' the grid from the updated data.
        If FoundInAC Then SaveACcfg()
        SetUpGrid()
    End Sub

    Private Sub cmdReadOffsets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReadOffsets.Click
        ' The flight save runs inside the simulator, so the follow-up step is left to
        ' tmrSaveDelay, and ResumeToAfterSave records which step should follow.
        ResumeToAfterSave = "CalSetPoints"
        fsx_simconnect.FlightSave(RunPath & "\Current3D", "Current 3D Flight", "Flight with current aircraft/location/time for patching with 3D cameras", 0)
        tmrSaveDelay.Enabled = True
    End Sub

    Private Sub optSBS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSBS.CheckedChanged
        ' The RunPath test also stops an empty path, since an empty string equals Nothing in VB.
        ' The handle test skips saves while the form is still being built, for example when
        ' LoadPref sets the options.
        If Not RunPath = Nothing And optSBS.IsHandleCreated Then SavePref()
    End Sub

    Private Sub optTBWin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTBWin.CheckedChanged
        If Not RunPath = Nothing And optTBWin.IsHandleCreated Then SavePref()
    End Sub

    Private Sub optTBFull_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTBFull.CheckedChanged
        If Not RunPath = Nothing And optTBFull.IsHandleCreated Then SavePref()
    End Sub


    Private Sub opt3DScn0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt3DScn0.CheckedChanged
        If opt3DScn0.Checked Then DestScn = 0
        If Not RunPath = Nothing And opt3DScn0.IsHandleCreated Then SavePref()
        ' The button is moved only when the chosen screen's marker has a positive Left; it is
        ' placed 7 pixels to the marker's left.
        If opt3DScn0.Checked And Screen0.Left > 0 Then
            btn3D.Left = Screen0.Left - 7
        End If
    End Sub

    Private Sub opt3DScn1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt3DScn1.CheckedChanged
        If opt3DScn1.Checked Then DestScn = 1
        If Not RunPath = Nothing And opt3DScn1.IsHandleCreated Then SavePref()
        If opt3DScn1.Checked And Screen1.Left > 0 Then
            btn3D.Left = Screen1.Left - 7
        End If
    End Sub

    Private Sub opt3DScn2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt3DScn2.CheckedChanged
        If opt3DScn2.Checked Then DestScn = 2
        If Not RunPath = Nothing And opt3DScn2.IsHandleCreated Then SavePref()
        If opt3DScn2.Checked And Screen2.Left > 0 Then
            btn3D.Left = Screen2.Left - 7
        End If
    End Sub

    Private Sub opt3DScn3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt3DScn3.CheckedChanged
        If opt3DScn3.Checked Then DestScn = 3
        If Not RunPath = Nothing And opt3DScn3.IsHandleCreated Then SavePref()
        If opt3DScn3.Checked And Screen3.Left > 0 Then
            btn3D.Left = Screen3.Left - 7
        End If
    End Sub

    Private Sub ScrollDelay_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles ScrollDelay.Scroll
        lblDelayFactor.Text = ScrollDelay.Value & "%"
        DelayFactor = ScrollDelay.Value
        ' Turning the timer off and on restarts its interval, so a drag of the scrollbar produces
        ' one save after it pauses, not one per step.
        tmrScrollChanged.Enabled = False
        tmrScrollChanged.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes one key per line in the order LoadPref reads them. Exactly one format option must be
    ''' checked, or every later line shifts by one. For example, a checked optSelectByClick gives
    ''' CInt(True) = -1, and Abs turns that into "SelectByClick=1".
    ''' </summary>
    Public Sub SavePref()
        Dim StringBuild As New System.Text.StringBuilder
        If optSBS.Checked Then StringBuild.Append("3DFormat=0").AppendLine()
        If optTBWin.Checked Then StringBuild.Append("3DFormat=1").AppendLine()
        If optTBFull.Checked Then StringBuild.Append("3DFormat=2").AppendLine()
        StringBuild.Append("3DScreen=" & DestScn).AppendLine()
        StringBuild.Append("SelectByClick=" & Math.Abs(CInt(optSelectByClick.Checked))).AppendLine()
        StringBuild.Append("DelayFactor=" & DelayFactor).AppendLine()
        ' CheckState is written as its number: 0 for unchecked, 1 for checked, 2 for
        ' indeterminate. LoadPref treats anything other than 1 as unchecked.
        StringBuild.Append("HeadTracking=" & Math.Abs(chkUsingHeadTracking.CheckState)).AppendLine()
        StringBuild.Append("BorderThreshold=" & BorderThreshold).AppendLine()
        StringBuild.Append("Previous3DView=" & Previous3DViewStr).AppendLine()
        ' False overwrites the whole file on each save.
        Using objWriter = New StreamWriter(RunPath & "\FSXNative3D.CFG", False)
            objWriter.Write(StringBuild.ToString)
        End Using
    End Sub
    Public Sub LoadPref()
        ' Parses the file line by line in fixed order. The text after the first "=" is the value,
        ' e.g. "3DFormat=2" gives Pos = 9 and Substring(9) = "2". A missing line or "=", or a
        ' non-numeric number, throws into the Catch. The Catch closes the file and resets only
        ' DelayFactor, and keeps whatever was already applied.
        Dim TxtLine, Discard, TxtValue As String, Pos As Integer
        Dim sr As System.IO.StreamReader = Nothing
        ' With no file, only DelayFactor is given a value; the controls keep their designer
        ' states.
        If System.IO.File.Exists(RunPath & "\FSXNative3D.CFG") Then
            Try
                sr = New System.IO.StreamReader(RunPath & "\FSXNative3D.CFG")
                TxtLine = sr.ReadLine()
                Pos = InStr(TxtLine, "=")
                Discard = TxtLine.Substring(0, Pos - 1)
                TxtValue = TxtLine.Substring(Pos)
                ' Checking an option here raises its CheckedChanged handler, which may call
                ' SavePref and rewrite the file while it is still being read, once the handle
                ' exists.
                If TxtValue = "0" Then
                    optSBS.Checked = True
                End If
                If TxtValue = "1" Then
                    optTBWin.Checked = True
                End If
                If TxtValue = "2" Then
                    optTBFull.Checked = True
                End If
                TxtLine = sr.ReadLine()
                Pos = InStr(TxtLine, "=")
                Discard = TxtLine.Substring(0, Pos - 1)
                TxtValue = TxtLine.Substring(Pos)
                If TxtValue = "0" Then
                    opt3DScn0.Checked = True
                    DestScn = 0
                End If
                If TxtValue = "1" Then
                    opt3DScn1.Checked = True
                    DestScn = 1
                End If
                If TxtValue = "2" Then
                    opt3DScn2.Checked = True
                    DestScn = 2
                End If
                If TxtValue = "3" Then
                    opt3DScn3.Checked = True
                    DestScn = 3
                End If
                TxtLine = sr.ReadLine()
                Pos = InStr(TxtLine, "=")
                Discard = TxtLine.Substring(0, Pos - 1)
                TxtValue = TxtLine.Substring(Pos)
                ' Any value other than "0" selects click mode.
                If TxtValue = "0" Then
                    optSelectByCtrlTab.Checked = True
                Else
                    optSelectByClick.Checked = True
                End If
                TxtLine = sr.ReadLine()
                Pos = InStr(TxtLine, "=")
                Discard = TxtLine.Substring(0, Pos - 1)
                TxtValue = TxtLine.Substring(Pos)
                If CInt(TxtValue) >= 80 And CInt(TxtValue) <= 300 Then
                    DelayFactor = CInt(TxtValue)
                Else
                    DelayFactor = 100
                End If
                ' The clamped value goes to the scrollbar. Values outside 80 to 300 never reach
                ' the control, so its range must cover them.
                ScrollDelay.Value = DelayFactor
                lblDelayFactor.Text = DelayFactor
                TxtLine = sr.ReadLine()
                Pos = InStr(TxtLine, "=")
                Discard = TxtLine.Substring(0, Pos - 1)
                TxtValue = TxtLine.Substring(Pos)
                If TxtValue = "1" Then
                    chkUsingHeadTracking.CheckState = CheckState.Checked
                Else
                    chkUsingHeadTracking.CheckState = CheckState.Unchecked
                End If
                TxtLine = sr.ReadLine()
                Pos = InStr(TxtLine, "=")
                Discard = TxtLine.Substring(0, Pos - 1)
                TxtValue = TxtLine.Substring(Pos)
                If CInt(TxtValue) >= 20 And CInt(TxtValue) <= 255 Then
                    BorderThreshold = CInt(TxtValue)
                Else
                    BorderThreshold = 30
                End If
                ' The scrollbar must accept 20 to 255, since any value in that range passes the
                ' check.
                ScrollBorderThreshold.Value = BorderThreshold
                lblBorderThreshold.Text = BorderThreshold
                TxtLine = sr.ReadLine()
                Pos = InStr(TxtLine, "=")
                Discard = TxtLine.Substring(0, Pos - 1)
                TxtValue = TxtLine.Substring(Pos)
                ' Kept as raw text and written back unchanged by SavePref.
                Previous3DViewStr = TxtValue
                sr.Close()
                sr = Nothing
            Catch
                If sr IsNot Nothing Then sr.Close()
                DelayFactor = 100
            End Try
        Else
            DelayFactor = 100
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the destination column cycles its value from blank to User to Aircraft and
    ''' back to blank. Any other text, such as a typed "USER", is left unchanged.
    ''' </summary>
    Private Sub camsGrid_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles camsGrid.CellDoubleClick
        If e.ColumnIndex = 9 Then
            If camsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Nothing Then
                camsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "User"
            ElseIf camsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "User" Then
                camsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "Aircraft"
            ElseIf camsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "Aircraft" Then
                camsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
            End If
        End If
        ' Sends Enter to the focused control, which ends any cell edit the double-click started.
        ' This happens for every column.
        System.Windows.Forms.SendKeys.Send("{ENTER}")
    End Sub

    Public Sub GetACName()
        If System.IO.File.Exists(RunPath & "\Current3D.FLT") Then
            Dim sr As New System.IO.StreamReader(RunPath & "\Current3D.FLT", System.Text.Encoding.Default)
            ' Scans Current3D.FLT once. After the "[Window.2]" line, each CurrentCamera line is
            ' matched against the four current cameras, and the scan stops at the line after
            ' "[Sim.0]".
            Dim k, i As Integer, TxtLine, TxtLine2, TxtLine3 As String
            Dim Ok As Boolean
            Try
                ACName = Nothing
                TxtLine2 = Nothing
                TxtLine3 = Nothing
                Guid3DCam = Nothing
                Do
                    TxtLine = sr.ReadLine
                    If TxtLine = "[Window.2]" Then 'Beginning of section that has all panels, including 3D view
                        Ok = True
                    End If
                    If Ok = True Then
                        If InStr(TxtLine, "CurrentCamera") > 0 Then
                            ' Drops the 14 characters of "CurrentCamera=" and compares the rest
                            ' with each camera Guid in upper case, so a lower-case GUID in the
                            ' file never matches.
                            TxtLine3 = TxtLine.Substring(14)
                            For i = 1 To 4
                                If TxtLine3 = UCase(Cam_Current(i).Guid) Then
                                    Guid3DCam = TxtLine3
                                    ' Cameras 1 to 4 map to 9 down to 6; a match on camera 1 gives
                                    ' 10 - 1 = 9.
                                    Current3DCam = 10 - i
                                End If
                            Next
                        End If
                    End If
                    ' TxtLine2 holds the previous line, so the aircraft name comes from the line
                    ' right after "[Sim.0]", minus its first four characters.
                    If TxtLine2 = "[Sim.0]" Then
                        ACName = TxtLine.Substring(4)
                        Exit Do
                    End If
                    TxtLine2 = TxtLine
                Loop Until sr.EndOfStream
                sr.Close()
                sr = Nothing
                ' OverlaidACName holds the last aircraft whose overrides were applied, so
                ' Cam_Current is overlaid only when the aircraft changes.
                If Not ACName = OverlaidACName And ACDefCount > 0 Then
                    ' Each stored entry for this aircraft replaces the current camera that has the
                    ' same title.
                    For k = 0 To ACDefCount - 1
                        If ACView(k).ACName = ACName Then
                            For i = 1 To 4
                                If Cam_Current(i).Title = ACView(k).Title Then
                                    Cam_Current(i) = ACView(k)
                                End If
                            Next
                        End If
                    Next k
                    OverlaidACName = ACName
                End If
            Catch
                sr.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Appends one entry per line of nine comma-separated fields, in SaveACcfg's order, starting at
    ''' the current ACDefCount. Calling it twice therefore doubles the list.
    ''' </summary>
    Public Sub ReadACcfg()
        If System.IO.File.Exists(RunPath & "\Aircraft3D.CFG") Then
            Dim MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(RunPath & "\Aircraft3D.CFG")
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.Delimiters = New String() {","}
            Dim CurrentRecord As String()
            Try
                Do While Not MyReader.EndOfData
                    CurrentRecord = MyReader.ReadFields()
                    ' A line with the wrong field count is reported with its line number and
                    ' skipped. A value containing a comma splits into extra fields and lands here.
                    If CurrentRecord.Count <> 9 Then
                        MessageBox.Show($"Incorrect Number field on line {MyReader.LineNumber}", "", MessageBoxButtons.OK)
                    Else
                        ACView(ACDefCount).ACName = CurrentRecord(0)
                        ACView(ACDefCount).Title = CurrentRecord(1)
                        ACView(ACDefCount).Guid = CurrentRecord(2)
                        ACView(ACDefCount).Zoom = CurrentRecord(3)
                        ACView(ACDefCount).Translation = CurrentRecord(4)
                        ACView(ACDefCount).Rotation = CurrentRecord(5)
                        ACView(ACDefCount).ChaseDirection = CurrentRecord(6)
                        ACView(ACDefCount).ChaseDistance = CurrentRecord(7)
                        ACView(ACDefCount).ChaseAltitude = CurrentRecord(8)
                        ACDefCount += 1

                    End If
                Loop
            Catch ex As Exception
                ' The parser is closed before the error is raised again to the caller.
                MyReader.Close()
                Throw ex
            End Try
            MyReader.Close()
        End If
    End Sub

    ''' <summary>
    ''' Sorts a copy, so ACView itself keeps its order and indexes. The file order follows
    ''' CameraDef's own comparison. With a count of 0 the ReDim makes an empty array, and an empty
    ''' file is written.
    ''' </summary>
    Public Sub SaveACcfg()
        Dim i As Integer, ACsort() As CameraDef, MyBuilder As System.Text.StringBuilder
        ReDim ACsort(0 To ACDefCount - 1)
        For i = 0 To ACDefCount - 1
            ACsort(i) = ACView(i)
        Next
        Array.Sort(ACsort)
        MyBuilder = New System.Text.StringBuilder
        For i = 0 To ACDefCount - 1
            MyBuilder.Append(ACsort(i).ACName & "," & ACsort(i).Title & "," & ACsort(i).Guid & "," & ACsort(i).Zoom & "," & ACsort(i).Translation & "," & ACsort(i).Rotation & "," & ACsort(i).ChaseDirection & "," & ACsort(i).ChaseDistance & "," & ACsort(i).ChaseAltitude).AppendLine()
        Next
        Using MyStream = New StreamWriter(RunPath & "\Aircraft3D.CFG", False)
            MyStream.Write(MyBuilder.ToString)
        End Using
    End Sub

    ''' <summary>
    ''' Fires only after a scroll pause, since each scroll event restarts the timer. Disabling it
    ''' here gives one save per pause.
    ''' </summary>
    Private Sub tmrScrollChanged_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrScrollChanged.Tick
        SavePref()
        tmrScrollChanged.Enabled = False
    End Sub

    ''' <summary>
    ''' Decides how many Ctrl+Tab presses to send to the simulator by sampling five vertically
    ''' adjacent pixels in each of two columns. A column counts as a border only if all five pixels
    ''' match, are grey (R = G = B) and are at least BorderThreshold bright.
    ''' </summary>
    Public Sub SelectMain()
        Dim i, Activate As Integer, AllLeftSame, AllRightSame As Boolean, pcL(4), pcR(4) As Color
        ' The first pause gives the screen time to settle before sampling.
        DelayFor(300)
        If Mode3D = 0 Then
            For i = 0 To 4
                pcL(i) = GetPixelColor(sLeft, i + bQuarter)
                pcR(i) = GetPixelColor(sRight, i + bQuarter)
            Next
        Else
            For i = 0 To 4
                pcL(i) = GetPixelColor(sLeft, i + tQuarter)
                pcR(i) = GetPixelColor(sLeft, i + bQuarter)
            Next
        End If
        AllLeftSame = True
        AllRightSame = True
        For i = 1 To 4
            If Not pcL(0) = pcL(i) Then AllLeftSame = False
            If Not pcR(0) = pcR(i) Then AllRightSame = False
        Next
        ' Example: five pixels of (40,40,40) with a threshold of 30 pass, while (40,40,41) or
        ' (25,25,25) fail.
        If AllLeftSame Then
            If pcL(0).R = pcL(0).G And pcL(0).R = pcL(0).B And pcL(0).R >= BorderThreshold Then
            Else
                AllLeftSame = False
            End If
        End If
        If AllRightSame Then
            If pcR(0).R = pcR(0).G And pcR(0).R = pcR(0).B And pcR(0).R >= BorderThreshold Then
            Else
                AllRightSame = False
            End If
        End If
        ' A left border means two presses, a right border (when the left fails) means one, and
        ' neither means none.
        If AllLeftSame Then
            Activate = 2
        ElseIf AllRightSame Then
            Activate = 1
        Else
            Activate = 0
        End If
        ' Brings the simulator window forward by its title, so the keys go there and not to this
        ' form.
        AppActivate("Microsoft Flight Simulator X")
        If Activate > 1 Then
            System.Windows.Forms.SendKeys.Send("^{TAB}")
            ' The pause between the two presses lets the first one take effect.
            DelayFor(300)
        End If
        If Activate > 0 Then
            System.Windows.Forms.SendKeys.Send("^{TAB}")
        End If
    End Sub

    Private Sub ScrollBorderThreshold_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles ScrollBorderThreshold.Scroll
        lblBorderThreshold.Text = ScrollBorderThreshold.Value
        BorderThreshold = ScrollBorderThreshold.Value
        tmrScrollChanged.Enabled = False
        tmrScrollChanged.Enabled = True
    End Sub

    Private Sub chkUsingHeadTracking_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUsingHeadTracking.CheckedChanged
        ' Head tracking and select-by-click exclude each other. Checking head tracking switches to
        ' Ctrl+Tab, which raises that option's own save.
        If chkUsingHeadTracking.IsHandleCreated And chkUsingHeadTracking.CheckState = CheckState.Checked Then
            optSelectByCtrlTab.Checked = True
        End If
        If Not RunPath = Nothing And chkUsingHeadTracking.IsHandleCreated Then SavePref()
    End Sub

    Private Sub optSelectByClick_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSelectByClick.CheckedChanged
        ' Choosing click mode clears head tracking, which raises its handler and saves again.
        If optSelectByClick.IsHandleCreated And optSelectByClick.Checked Then
            chkUsingHeadTracking.CheckState = CheckState.Unchecked
        End If
        If Not RunPath = Nothing And optSelectByClick.IsHandleCreated Then SavePref()
    End Sub

    Private Sub optSelectByCtrlTab_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSelectByCtrlTab.CheckedChanged
        If Not RunPath = Nothing And optSelectByCtrlTab.IsHandleCreated Then SavePref()
    End Sub

    ''' <summary>
    ''' Restarts through SimCon with Menu_SubSTART when the aircraft in Current3D.FLT differs from
    ''' ACName. The name comes from the line after "[Sim.0]", minus its first four characters.
    ''' </summary>
    Public Sub ReadAc()
        If System.IO.File.Exists(RunPath & "\Current3D.FLT") Then
            Dim sr As New System.IO.StreamReader(RunPath & "\Current3D.FLT", System.Text.Encoding.Default)
            Dim TxtLine As String, FlightACName As String
            Try
                ' If "[Sim.0]" is missing, the loop stops at the end of the file and the next
                ' ReadLine returns Nothing. Substring then throws, and the empty Catch absorbs it,
                ' so nothing is sent.
                Do Until TxtLine = "[Sim.0]" Or sr.EndOfStream
                    TxtLine = sr.ReadLine
                Loop
                TxtLine = sr.ReadLine
                FlightACName = TxtLine.Substring(4)
                If Not FlightACName = ACName Then SimCon(EVENT_ID.Menu_SubSTART, False)
            Catch ex As Exception
            End Try
            sr.Close()
            sr = Nothing
        End If
    End Sub

End Class
