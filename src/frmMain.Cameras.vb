' Sets up a stereo view in the simulator's saved flight Current3D.FLT and edits per-camera offsets
' in a grid. ReadCameras loads four cameras each from the defaults and user CFG files into
' Cam_Default and Cam_User, and SetUpGrid shows one set. BuildFLT rewrites the flight so Window.1
' fills the screen and new Window.2 and Window.3 sections repeat its camera sections, matched by
' Guid against Cam_Current. ReadCamSP reads those two windows back into Cam_This_Left and
' Cam_This, and CalSetPoints copies Cam_This into the grid's editable columns. ReadCameras must
' run first, since the other methods index the arrays it sizes and fills.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports System.IO
Imports System.Math
Imports System.Drawing.Color
Imports Microsoft.FlightSimulator.SimConnect
Imports Microsoft.Win32.Registry
Imports <xmlns:ns="SimBase.xsd">
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.IO.Path
Imports System.Xml.Serialization

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Folder that every path in this part joins with a leading backslash: Current3D.FLT, fov.ini
    ''' and both camera CFG files.
    ''' </summary>
    Public RunPath As String
    Public SBS As Boolean
    Public Current3DCam As Integer
    ''' <summary>
    ''' Camera Guid that BuildFLT writes as CurrentCamera in all three windows. When it is Nothing
    ''' or "", BuildFLT uses Cam_Default(1).Guid and sets Current3DCam to 9.
    ''' </summary>
    Public Guid3DCam As String
    ''' <summary>
    ''' Appended as a whole line into [Window.2], so it must hold its own key and value.
    ''' UniCoordStr_Right does the same for [Window.3].
    ''' </summary>
    Public UniCoordStr_Left As String
    Public UniCoordStr_Right As String
    ''' <summary>
    ''' Names the step that tmrSaveDelay_Tick runs next: "CalSetPoints", "StartCapture" or "ReadAC".
    ''' Any other value runs nothing.
    ''' </summary>
    Public ResumeToAfterSave As String
    ''' <summary>
    ''' SetUpGrid stores True here, which becomes -1. The option handlers' "= True" test also
    ''' converts True to -1, so it holds only after the first SetUpGrid.
    ''' </summary>
    Public GridReady As Integer
    Public ACName As String
    ''' <summary>
    ''' Cameras use indices 1 to 4. In Cam_Default and Cam_User, index 0 only collects keys that
    ''' come before the first Title line of the CFG file.
    ''' </summary>
    Public Cam_Default() As CameraDef
    ''' <summary>
    ''' Cam_This gets values read back from [Window.3] and Cam_This_Left from [Window.2].
    ''' Cam_Current is what BuildFLT matches Guids against and writes into those windows.
    ''' </summary>
    Public Cam_This() As CameraDef
    Public Cam_This_Left() As CameraDef
    Public Cam_Current() As CameraDef

    Private a As Integer

    ''' <summary>
    ''' Rewrites Current3D.FLT in place and does nothing if it is missing. Everything through
    ''' [Window.1] is kept and that window is forced maximized over 0..8192 by 0..6144. Its camera
    ''' sections are copied into new [Window.2] and [Window.3] sections, any later window sections
    ''' are dropped, and the tail from [EFIS] on is kept.
    ''' </summary>
    Public Sub BuildFLT()

        Dim currentline As String
        Dim ii As Integer
        Dim Current3DFLT As StreamReader
        Dim FLTout1 As StringBuilder
        Dim FLTout2 As StringBuilder
        Dim FLToutRest As StringBuilder
        Dim FLTout3 As StringBuilder
        Dim thissection As String
        Dim nextbit As String
        Dim SetGuid As String
        Dim CamGot As Integer

        If File.Exists(RunPath + "\Current3D.FLT") Then

            Current3DFLT = New StreamReader(RunPath + "\Current3D.FLT", System.Text.Encoding.Default)

            FLTout1 = New StringBuilder
            FLTout2 = New StringBuilder
            FLToutRest = New StringBuilder
            FLTout3 = New StringBuilder

            GetACName()

            Try
                If Guid3DCam <> Nothing Then
                    SetGuid = Guid3DCam
                Else
                    SetGuid = Cam_Default(1).Guid
                    Current3DCam = 9
                End If

                ' The file is expected to hold the exact line [Window.1]. Copying stops right
                ' after that header.
                Do
                    currentline = Current3DFLT.ReadLine
                    FLTout1.Append(currentline).AppendLine()
                Loop While currentline <> "[Window.1]"

                ' Discards the seven lines after the header. The seven lines appended next take
                ' their place.
                For ii = 1 To 7
                    currentline = Current3DFLT.ReadLine
                Next

                FLTout1.Append("Order=2").AppendLine()
                FLTout1.Append("Active=False").AppendLine()
                FLTout1.Append("Undocked=False").AppendLine()
                FLTout1.Append("Maximized=True").AppendLine()
                FLTout1.Append("ScreenUniCoords=0, 0, 8192, 6144").AppendLine()
                FLTout1.Append("UndocCoords=0, 0, 0, 0").AppendLine()
                FLTout1.Append("CurrentCamera=" & SetGuid).AppendLine()

                ' Window.2 gets Order=0 and Window.3 gets Order=1 with Active=True. All three
                ' windows use SetGuid, so they open on the same camera.
                FLTout2.Append("[Window.2]").AppendLine()
                FLTout2.Append("Order=0").AppendLine()
                FLTout2.Append("Active=False").AppendLine()
                FLTout2.Append("Undocked=False").AppendLine()
                FLTout2.Append("Maximized=False").AppendLine()
                FLTout2.Append(UniCoordStr_Left).AppendLine()
                FLTout2.Append("UndocCoords=0, 0, 0, 0").AppendLine()
                FLTout2.Append("CurrentCamera=" & SetGuid).AppendLine()

                FLTout3.Append("[Window.3]").AppendLine()
                FLTout3.Append("Order=1").AppendLine()
                FLTout3.Append("Active=True").AppendLine()
                FLTout3.Append("Undocked=False").AppendLine()
                FLTout3.Append("Maximized=False").AppendLine()
                FLTout3.Append(UniCoordStr_Right).AppendLine()
                FLTout3.Append("UndocCoords=0, 0, 0, 0").AppendLine()
                FLTout3.Append("CurrentCamera=" & SetGuid).AppendLine()

                Do
                    currentline = Current3DFLT.ReadLine
                    ' Eight spaces of padding let Substring(0, 8) run on short or empty lines. For
                    ' example, "[EFIS]" pads to 14 characters whose first eight are "[EFIS]  ",
                    ' which is not a window header.
                    nextbit = currentline & "        "
                    If currentline = "[EFIS]" Or nextbit.Substring(0, 8) = "[Window." Then
                        Exit Do
                    End If
                    ' CamGot has three states. 0 means inside a camera section before its Guid,
                    ' and lines go to all three windows; 1 to 4 means a matched camera; -1 means a
                    ' matched camera was already written, and its remaining lines go only to
                    ' Window.1.
                    If InStr(currentline, "Camera.") > 0 Then
                        CamGot = 0
                    End If
                    If InStr(currentline, "Guid") > 0 Then
                        ' InStr is 1-based, so Substring(ii) starts just after "=": "Guid=X1"
                        ' gives ii 5 and the value "X1".
                        ii = InStr(currentline, "=")
                        thissection = UCase(currentline.Substring(ii))
                        ' The match ignores case. A Guid matching none of the four leaves CamGot
                        ' at 0, so that camera is copied unchanged into all three windows.
                        For ii = 1 To 4
                            If thissection = UCase(Cam_Current(ii).Guid) Then
                                CamGot = ii
                            End If
                        Next
                    End If
                    If CamGot > 0 Then
                        ' The original Guid line stays in Window.1. Window.2 gets Cam_Current's
                        ' Guid and Zoom with zero translation and ChaseDirection -0. Window.3 gets
                        ' Cam_Current's own translation and chase direction.
                        FLTout1.Append(currentline).AppendLine()
                        FLTout2.Append("Guid=" & Cam_Current(CamGot).Guid).AppendLine()
                        FLTout2.Append("Zoom=" & Cam_Current(CamGot).Zoom).AppendLine()
                        FLTout2.Append("Translation=0, 0, 0").AppendLine()
                        ' Optional keys are written only when the Cam_Current field differs from
                        ' its type's default value. A stored value of 0 is therefore also left
                        ' out.
                        If Cam_Current(CamGot).Rotation <> Nothing Then
                            FLTout2.Append("Rotation=0, 0, 0").AppendLine()
                        End If
                        If Cam_Current(CamGot).ChaseDirection <> Nothing Then
                            FLTout2.Append("ChaseDirection=-0").AppendLine()
                        End If
                        If Cam_Current(CamGot).ChaseDistance <> Nothing Then
                            FLTout2.Append("ChaseDistance=" & Cam_Current(CamGot).ChaseDistance).AppendLine()
                        End If
                        If Cam_Current(CamGot).ChaseAltitude <> Nothing Then
                            FLTout2.Append("ChaseAltitude=" & Cam_Current(CamGot).ChaseAltitude).AppendLine()
                        End If
                        ' A blank line ends each generated block. ReadCamSP relies on blank lines
                        ' to find where a camera's key lines stop.
                        FLTout2.AppendLine()
                        FLTout3.Append("Guid=" & Cam_Current(CamGot).Guid).AppendLine()
                        FLTout3.Append("Zoom=" & Cam_Current(CamGot).Zoom).AppendLine()
                        FLTout3.Append("Translation=" & Cam_Current(CamGot).Translation).AppendLine()
                        If Cam_Current(CamGot).Rotation <> Nothing Then
                            FLTout3.Append("Rotation=0, 0, 0").AppendLine()
                        End If
                        If Cam_Current(CamGot).ChaseDirection <> Nothing Then
                            FLTout3.Append("ChaseDirection=" & Cam_Current(CamGot).ChaseDirection).AppendLine()
                        End If
                        If Cam_Current(CamGot).ChaseDistance <> Nothing Then
                            FLTout3.Append("ChaseDistance=" & Cam_Current(CamGot).ChaseDistance).AppendLine()
                        End If
                        If Cam_Current(CamGot).ChaseAltitude <> Nothing Then
                            FLTout3.Append("ChaseAltitude=" & Cam_Current(CamGot).ChaseAltitude).AppendLine()
                        End If
                        FLTout3.AppendLine()
                        ' From here the rest of this camera's original lines reach Window.1 only,
                        ' since Window.2 and Window.3 already have their generated set.
                        CamGot = -1
                    Else
                        ' For an Integer, Nothing is 0, so this is the "before the Guid" state.
                        If CamGot = Nothing Then
                            If InStr(currentline, "Camera.") > 0 Then
                                FLTout1.Append(currentline).AppendLine()
                                ' Headers are renumbered by replacing their first nine characters,
                                ' "[Camera.1". For example, "[Camera.1.3]" becomes "[Camera.2.3]"
                                ' and "[Camera.3.3]".
                                FLTout2.Append("[Camera.2" + currentline.Substring(9)).AppendLine()
                                FLTout3.Append("[Camera.3" + currentline.Substring(9)).AppendLine()
                            Else
                                FLTout1.Append(currentline).AppendLine()
                                FLTout2.Append(currentline).AppendLine()
                                FLTout3.Append(currentline).AppendLine()
                            End If
                        Else
                            If CamGot = -1 Then
                                FLTout1.Append(currentline).AppendLine()
                            End If
                        End If
                    End If
                Loop
                ' When the camera sections ended at another window header, the old window sections
                ' are skipped up to [EFIS]. The new Window.2 and Window.3 then replace them rather
                ' than being added alongside.
                If nextbit.Substring(0, 8) = "[Window." Then
                    Do
                        currentline = Current3DFLT.ReadLine
                    Loop Until currentline = "[EFIS]"
                End If
                ' currentline is "[EFIS]" here on both paths, and it starts the kept tail.
                FLToutRest.Append(currentline).AppendLine()
                Do
                    currentline = Current3DFLT.ReadLine
                    FLToutRest.Append(currentline).AppendLine()
                    ' nextbit now holds the previous line. The line right after [Sim.0], minus its
                    ' first four characters, is shown in txtAircraft.
                    If nextbit = "[Sim.0]" Then
                        txtAircraft.Text = currentline.Substring(4)
                    End If
                    nextbit = currentline
                Loop While Not Current3DFLT.EndOfStream

                Current3DFLT.Close()
                Current3DFLT = Nothing

                ' The reader is closed before the same file is overwritten with Encoding.Default.
                ' Sections are written as head plus Window.1, then Window.2, Window.3 and the
                ' tail.
                Using sw As New StreamWriter(RunPath + "\Current3D.FLT", False, System.Text.Encoding.Default)
                    sw.Write(FLTout1.ToString)
                    sw.Write(FLTout2.ToString)
                    sw.Write(FLTout3.ToString)
                    sw.Write(FLToutRest.ToString)
                End Using

            Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                MsgBox("Line " & ex.Message & " is invalid.  Skipping")
            End Try

            FLTout1 = Nothing
            FLToutRest = Nothing
            FLTout2 = Nothing
            FLTout3 = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Reads Current3D.FLT in the layout BuildFLT writes. Camera values under [Window.2] go to
    ''' Cam_This_Left and those under [Window.3] to Cam_This. The line after [Sim.0] gives ACName
    ''' and the aircraft text.
    ''' </summary>
    Public Sub ReadCamSP()

        Dim CamGot As Integer
        Dim ThisSection As String
        Dim ii As Integer
        Dim CurrentLine As String
        Dim ReadBack As StreamReader
        Dim ThisPara As String
        Dim thisparastr As String

        If File.Exists(RunPath + "\Current3D.FLT") Then

            ReadBack = New StreamReader(RunPath + "\Current3D.FLT", System.Text.Encoding.Default)

            Try

                ' Stops at the header or at end of file, where ReadLine returns Nothing.
                Do
                    CurrentLine = ReadBack.ReadLine
                Loop Until CurrentLine = "[Window.2]" Or CurrentLine Is Nothing

                ' Skips the seven window key lines that BuildFLT writes after each header.
                For ii = 1 To 7
                    CurrentLine = ReadBack.ReadLine
                Next

                Do
                    CurrentLine = ReadBack.ReadLine

                    If InStr(CurrentLine, "[Camera.") > 0 Then
                        CamGot = 0
                    End If
                    ' Matches against Cam_Default Guids, ignoring case, so only the four default
                    ' cameras are read.
                    If InStr(CurrentLine, "Guid") > 0 Then
                        ii = InStr(CurrentLine, "=")
                        ThisSection = UCase(CurrentLine.Substring(ii))
                        For ii = 1 To 4
                            If ThisSection = UCase(Cam_Default(ii).Guid) Then
                                CamGot = ii
                            End If
                        Next
                    End If

                    If CamGot > 0 Then
                        ' The upper-cased Guid goes into Cam_This even in this left pass. The
                        ' right pass below overwrites it for each camera it finds.
                        Cam_This(CamGot).Guid = ThisSection
                        ' Reads key=value lines until a blank line. Comparing a string with
                        ' Nothing treats Nothing as "", so end of file also stops the loop.
                        Do
                            CurrentLine = ReadBack.ReadLine
                            If CurrentLine <> Nothing Then
                                ii = InStr(CurrentLine, "=")
                                ThisPara = CurrentLine.Substring(0, ii - 1)
                                thisparastr = CurrentLine.Substring(ii)
                                Select Case UCase(ThisPara)
                                    Case "TITLE"
                                        Cam_This_Left(CamGot).Title = thisparastr
                                    Case "GUID"
                                        Cam_This_Left(CamGot).Guid = thisparastr
                                    Case "ZOOM"
                                        ' Values are rounded to three decimals, so "Zoom=0.70049"
                                        ' gives 0.7.
                                        Cam_This_Left(CamGot).Zoom = Round(Val(thisparastr), 3)
                                    Case "TRANSLATION"
                                        ' Only the first comma-separated part of Translation is
                                        ' kept: "0.03214, 0, 0" gives 0.032.
                                        Cam_This_Left(CamGot).Translation = Round(ValFromStr(thisparastr), 3)
                                    Case "ROTATION"
                                        Cam_This_Left(CamGot).Rotation = thisparastr
                                    Case "CHASEDIRECTION"
                                        Cam_This_Left(CamGot).ChaseDirection = Round(Val(thisparastr), 3)
                                    Case "CHASEDISTANCE"
                                        Cam_This_Left(CamGot).ChaseDistance = Round(Val(thisparastr), 3)
                                    Case "CHASEALTITUDE"
                                        Cam_This_Left(CamGot).ChaseAltitude = Round(Val(thisparastr), 3)
                                End Select
                            End If
                        Loop While CurrentLine <> Nothing
                        CamGot = -1
                    End If

                    ' A padded copy is used only for the window-header test. After a camera block
                    ' CurrentLine is the blank line, so the test sees eight spaces.
                    thisparastr = CurrentLine + "        "

                Loop Until CurrentLine = "[EFIS]" Or thisparastr.Substring(0, 8) = "[Window." Or CurrentLine Is Nothing

                ' The left window ended at the next window header, taken to be [Window.3]. If it
                ' ended at [EFIS] or at the end of the file instead, Cam_This and the aircraft name
                ' are left as they were.
                If thisparastr.Substring(0, 8) = "[Window." Then

                    ' CurrentLine is the next window header here, and its seven key lines are
                    ' skipped.
                    For ii = 1 To 7
                        CurrentLine = ReadBack.ReadLine
                    Next

                    ' Same parsing as the left pass, writing into Cam_This.
                    Do
                        CurrentLine = ReadBack.ReadLine
                        If InStr(CurrentLine, "[Camera.") > 0 Then
                            CamGot = 0
                        End If
                        If InStr(CurrentLine, "Guid") > 0 Then
                            ii = InStr(CurrentLine, "=")
                            ThisSection = UCase(CurrentLine.Substring(ii))
                            For ii = 1 To 4
                                If ThisSection = UCase(Cam_Default(ii).Guid) Then
                                    CamGot = ii
                                End If
                            Next
                        End If

                        If CamGot > 0 Then
                            Cam_This(CamGot).Guid = ThisSection
                            Do
                                CurrentLine = ReadBack.ReadLine
                                If CurrentLine <> Nothing Then
                                    ii = InStr(CurrentLine, "=")
                                    ThisPara = CurrentLine.Substring(0, ii - 1)
                                    thisparastr = CurrentLine.Substring(ii)
                                    Select Case UCase(ThisPara)
                                        Case "TITLE"
                                            Cam_This(CamGot).Title = thisparastr
                                        Case "GUID"
                                            Cam_This(CamGot).Guid = thisparastr
                                        Case "ZOOM"
                                            Cam_This(CamGot).Zoom = Round(Val(thisparastr), 3)
                                        Case "TRANSLATION"
                                            Cam_This(CamGot).Translation = Round(ValFromStr(thisparastr), 3)
                                        Case "ROTATION"
                                            Cam_This(CamGot).Rotation = thisparastr
                                        Case "CHASEDIRECTION"
                                            Cam_This(CamGot).ChaseDirection = Round(Val(thisparastr), 3)
                                        Case "CHASEDISTANCE"
                                            Cam_This(CamGot).ChaseDistance = Round(Val(thisparastr), 3)
                                        Case "CHASEALTITUDE"
                                            Cam_This(CamGot).ChaseAltitude = Round(Val(thisparastr), 3)
                                    End Select
                                End If
                            Loop While CurrentLine <> Nothing
                            CamGot = -1
                        End If

                        thisparastr = CurrentLine + "        "

                    Loop Until CurrentLine = "[EFIS]" Or thisparastr.Substring(0, 8) = "[Window."

                    ' Skips ahead to [Sim.0]. The following line, minus its first four characters,
                    ' becomes ACName.
                    Do Until CurrentLine = "[Sim.0]"
                        CurrentLine = ReadBack.ReadLine
                    Loop

                    CurrentLine = ReadBack.ReadLine
                    ACName = CurrentLine.Substring(4)
                    txtAircraft.Text = ACName
                End If

            Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                MsgBox("Line " & ex.Message & " is invalid.  Skipping")
            End Try

            ReadBack.Close()
            ReadBack = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Overwrites fov.ini with a [Main] section. "Reset" writes FOV and wFOV as 1000, "SBS" writes
    ''' wFOV as 500, and "TB" writes FOV as 500. Any other ViewType writes no FOV lines, only v,
    ''' sFOV and a.
    ''' </summary>
    Public Sub WriteFOVini(ByVal ViewType As String)

        Dim FOVOut As New StringBuilder

        FOVOut.Append("[Main]").AppendLine()

        Select Case ViewType
            Case "Reset"
                FOVOut.Append("FOV = 1000").AppendLine()
                FOVOut.Append("wFOV = 1000").AppendLine()
            Case "SBS"
                FOVOut.Append("FOV = 1000").AppendLine()
                FOVOut.Append("wFOV = 500").AppendLine()
            Case "TB"
                FOVOut.Append("FOV = 500").AppendLine()
                FOVOut.Append("wFOV = 1000").AppendLine()
        End Select
        FOVOut.Append("v = 1").AppendLine()
        FOVOut.Append("sFOV = 0").AppendLine()
        FOVOut.Append("a = 1").AppendLine()

        ' Uses no explicit encoding, so StreamWriter writes UTF-8 without a byte order mark,
        ' unlike the FLT file's Encoding.Default.
        Using FOVini As New StreamWriter(RunPath + "\fov.ini", False)
            FOVini.Write(FOVOut.ToString)
        End Using

    End Sub

    ''' <summary>
    ''' Returns the first number of a comma-separated list as a Single. InStr gives the comma's
    ''' 1-based position, or 0 when there is none, and then the whole string is parsed. For "0.5, 0,
    ''' 0", tchar is 4, so "0.5," is read and Val stops at the comma, giving 0.5.
    ''' </summary>
    Public Function ValFromStr(ByVal FLTStr As String) As Single

        Dim tchar As Integer

        tchar = InStr(FLTStr, ",")
        If tchar = Nothing Then
            ValFromStr = Val(FLTStr)
            Exit Function
        End If
        ValFromStr = Val(FLTStr.Substring(0, tchar))

    End Function

    ''' <summary>
    ''' Disabling first makes the timer fire once per Enabled. ResumeToAfterSave is cleared before
    ''' each call, so the step does not repeat and the called step can set a new one.
    ''' </summary>
    Private Sub tmrSaveDelay_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrSaveDelay.Tick
        tmrSaveDelay.Enabled = False
        Select Case ResumeToAfterSave
            Case "CalSetPoints"
                ResumeToAfterSave = Nothing
                CalSetPoints()

            Case "StartCapture"
                ResumeToAfterSave = Nothing
                StartCapture()

            Case "ReadAC"
                ResumeToAfterSave = Nothing
                ReadAc()

        End Select
    End Sub

    ''' <summary>
    ''' Sizes the camera arrays and reads 3DCamera_Defaults.CFG into Cam_Default and
    ''' 3DCamera_User.CFG into Cam_User, the defaults while there is no user file. Each block starts
    ''' with its Title line; Translation keeps its first component only, as ValFromStr reads it.
    ''' </summary>
    Public Sub ReadCameras()
        Dim CamFiles() As String = {RunPath & "\3DCamera_Defaults.CFG", RunPath & "\3DCamera_User.CFG"}
        Dim f, i, Pos As Integer, TxtLine, TxtValue As String

        ReDim Cam_This(4), Cam_This_Left(4), Cam_Current(4)
        ' Room for the per-aircraft entries that ReadACcfg and cmdSaveUserOffsets append.
        ReDim ACView(999)
        ' Without a user file, both passes read the defaults, so Cam_User starts equal to
        ' Cam_Default but in its own array.
        If Not File.Exists(CamFiles(1)) Then CamFiles(1) = CamFiles(0)

        For f = 0 To 1
            ' Declared inside the loop, so each file gets a fresh array and Cam_Default and
            ' Cam_User never share one.
            Dim Cams(4) As CameraDef
            ' i starts at 0 and each Title line moves it up, so a file holds at most four Title
            ' lines for the indices 0 to 4.
            i = 0
            Using sr As New StreamReader(CamFiles(f))
                Do Until sr.EndOfStream
                    TxtLine = sr.ReadLine
                    Pos = InStr(TxtLine, "=")
                    ' Lines without "=", such as headers and blanks, are skipped. The key is
                    ' matched ignoring case, and the value is everything after the first "=".
                    If Pos > 0 Then
                        TxtValue = TxtLine.Substring(Pos)
                        Select Case UCase(TxtLine.Substring(0, Pos - 1))
                            Case "TITLE"
                                i += 1
                                Cams(i).Title = TxtValue
                            Case "GUID"
                                Cams(i).Guid = TxtValue
                            Case "ZOOM"
                                Cams(i).Zoom = Val(TxtValue)
                            Case "TRANSLATION"
                                Cams(i).Translation = ValFromStr(TxtValue)
                            Case "ROTATION"
                                Cams(i).Rotation = TxtValue
                            Case "CHASEDIRECTION"
                                Cams(i).ChaseDirection = Val(TxtValue)
                            Case "CHASEDISTANCE"
                                Cams(i).ChaseDistance = Val(TxtValue)
                            Case "CHASEALTITUDE"
                                Cams(i).ChaseAltitude = Val(TxtValue)
                        End Select
                    End If
                Loop
            End Using
            If f = 0 Then Cam_Default = Cams Else Cam_User = Cams
        Next
        ' cmdSaveUserOffsets builds on the user cameras, so their Guids and chase distances stay.
        Cam_Build = Cam_User.Clone()
    End Sub

    ''' <summary>
    ''' Rows 0 to 3 are cameras 1 to 4. Each value has a read-only column with the stored value
    ''' (Cam_Default or Cam_User, as the options say) and an editable one with the value to save;
    ''' column 9 is "Save To", read-only and cycled by camsGrid_CellDoubleClick.
    ''' </summary>
    Public Sub SetUpGrid()
        Dim i As Integer, Cams() As CameraDef

        ' Columns are built only on the first call; later calls just refill the rows.
        If camsGrid.ColumnCount = 0 Then
            For Each Heading As String In {"Camera", "Zoom", "Zoom To Save", "Translation", "Translation To Save", "Chase Direction", "Direction To Save", "Chase Altitude", "Altitude To Save", "Save To"}
                camsGrid.Columns.Add(Heading, Heading)
            Next
            camsGrid.Columns(0).ReadOnly = True
            ' Columns 1, 3, 5 and 7 hold stored values. With columns 0 and 9 also read-only, only
            ' 2, 4, 6 and 8 can be edited.
            For i = 1 To 7 Step 2
                camsGrid.Columns(i).ReadOnly = True
            Next
            camsGrid.Columns(9).ReadOnly = True
            camsGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End If

        If optShowDefault.Checked Then Cams = Cam_Default Else Cams = Cam_User
        ' Rows are rebuilt from the chosen source, so any edits in the "To Save" columns are lost
        ' on each call.
        camsGrid.Rows.Clear()
        For i = 1 To 4
            camsGrid.Rows.Add(Cams(i).Title, Cams(i).Zoom, Cams(i).Zoom, Cams(i).Translation, Cams(i).Translation, Cams(i).ChaseDirection, Cams(i).ChaseDirection, Cams(i).ChaseAltitude, Cams(i).ChaseAltitude, "")
        Next
        GridReady = True
    End Sub

    ''' <summary>
    ''' Runs after "Read Current Offsets" has saved the flight: the right eye's values read back from
    ''' Current3D.FLT go into the columns to save. ReadCamSP shows the aircraft's name.
    ''' </summary>
    Public Sub CalSetPoints()
        Dim i As Integer
        ' Row i-1 holds camera i. A camera that ReadCamSP did not find keeps whatever Cam_This
        ' held before.
        ReadCamSP()
        For i = 1 To 4
            camsGrid.Rows(i - 1).Cells(2).Value = Cam_This(i).Zoom
            camsGrid.Rows(i - 1).Cells(4).Value = Cam_This(i).Translation
            camsGrid.Rows(i - 1).Cells(6).Value = Cam_This(i).ChaseDirection
            camsGrid.Rows(i - 1).Cells(8).Value = Cam_This(i).ChaseAltitude
        Next
    End Sub

    Private Sub cmdView_3DVC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView_3DVC.CheckedChanged
        ' CheckedChanged also fires when a button is unchecked, so only the newly checked view
        ' acts. The 3DVC value 9 matches BuildFLT's fallback.
        If cmdView_3DVC.Checked = True Then
            SafeView(EVENT_ID.Cam_3DVC)
            Current3DCam = 9
        End If
    End Sub

    Private Sub cmdView_3DSpot_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView_3DSpot.CheckedChanged
        If cmdView_3DSpot.Checked = True Then
            SafeView(EVENT_ID.Cam_3DSpot)
            Current3DCam = 8
        End If
    End Sub

    Private Sub cmdView_3DLockedSpot_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView_3DLockedSpot.CheckedChanged
        If cmdView_3DLockedSpot.Checked = True Then
            SafeView(EVENT_ID.Cam_3DLockedSpot)
            Current3DCam = 7
        End If
    End Sub

    Private Sub cmdView_3DTower_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView_3DTower.CheckedChanged
        If cmdView_3DTower.Checked = True Then
            SafeView(EVENT_ID.Cam_3DTower)
            Current3DCam = 6
        End If
    End Sub

    Private Sub optShowDefault_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optShowDefault.CheckedChanged
        ' Does nothing until SetUpGrid has run once.
        If GridReady = True Then
            SetUpGrid()
        End If
    End Sub

    Private Sub optShowUser_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optShowUser.CheckedChanged
        If GridReady = True Then
            SetUpGrid()
        End If
    End Sub

    Private Sub cmdRestoreDefaultOffsets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestoreDefaultOffsets.Click
        Dim Resp As Integer
        Resp = MsgBox("This will over-write your User view adjustments with the original defaults." & vbCrLf & vbCrLf & "Are you sure you want to do this?", MsgBoxStyle.YesNo, "Confirm Over-Write")
        ' Only the file is replaced; Cam_User and the grid are not reloaded by this handler.
        If Resp = MsgBoxResult.Yes Then
            Try
                ' Overwrites the user file with the defaults file. A failure is shown.
                File.Copy(RunPath + "\3DCamera_Defaults.CFG", RunPath + "\3DCamera_User.CFG", True)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

End Class
