''' <summary>The grid's jobs: the list, Play Loop, Send String and each cell's controls.</summary>
Public Class FormMainTests
    Inherits FormMainFixture

    <Fact>
    Public Sub Start_ListsMediaFilesRelativeToStartupFolder()
        ' The listing is expected to be relative to the startup folder, so files are made there
        ' and in a subfolder, and removed again in the Finally block.
        Dim root As String = Application.StartupPath
        Dim subFolder As String = Path.Combine(root, "listed")
        Directory.CreateDirectory(subFolder)
        ' Only lower-case media extensions are expected in the list: the .txt file and the
        ' upper-case .MP4 must both be left out.
        Dim made As String() = {Path.Combine(root, "top.mpg"), Path.Combine(subFolder, "deep.mp4"), _
            Path.Combine(subFolder, "notes.txt"), Path.Combine(root, "loud.MP4")}
        For Each name As String In made
            File.WriteAllText(name, "")
        Next
        Try
            form.Show()
            Dim items = Find(Of ListBox)("listBox1").Items.Cast(Of String)().ToList()
            Assert.Contains("top.mpg", items)
            Assert.Contains(Path.Combine("listed", "deep.mp4"), items)
            Assert.Contains(Path.Combine("clips", "tall.gif"), items)
            Assert.DoesNotContain(Path.Combine("listed", "notes.txt"), items)
            Assert.DoesNotContain("loud.MP4", items)
        Finally
            ' Deleting the subfolder recursively also removes deep.mp4 and notes.txt, so only the
            ' two top-level files need their own Delete.
            Directory.Delete(subFolder, True)
            File.Delete(made(0))
            File.Delete(made(3))
        End Try
    End Sub

    <Fact>
    Public Sub PlayLoop_OpensSelectedClipInFirstFreeCellOnlyWithSelection()
        form.Show()
        ' With nothing selected, Play Loop must send nothing, so the command log stays empty.
        Find(Of Button)("btnPlayLoop").PerformClick()
        Assert.Equal("", Log())

        ' Started from another working folder, as from a shortcut.
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Try
            PlayLoop("wide.avi")
        Finally
            Directory.SetCurrentDirectory(Application.StartupPath)
        End Try
        ' The label names the alias the clip got, which is the cell index, then the reported
        ' length, then the relative path.
        Assert.Equal("Alias:0, Length:2000 ms or frames " & vbCrLf & Path.Combine("clips", "wide.avi"), Field(Of Label())("lblMedia")(0).Text)
        Assert.Contains("put 0 window at 10 80 300 225" & vbCrLf & "play 0 repeat", Log())
        Assert.Equal("playing", player.mciSendString("status 0 mode"))
        Assert.True(Field(Of TrackBar())("trkMedia")(0).Visible)
        Assert.True(Field(Of Button())("btnMediaClose")(0).Visible)
    End Sub

    <Fact>
    Public Sub PlayLoop_FullGridReusesCellsInTurn()
        PlayLoop("wide.avi", "tall.gif", "wide.avi", "tall.gif", "wide.avi", "tall.gif")
        ' The regex takes the digit after each "alias" in the logged open commands, in order.
        Dim opened = System.Text.RegularExpressions.Regex.Matches(Log(), "open .* alias (\d)").Cast(Of System.Text.RegularExpressions.Match)()
        ' Six clips in a four-cell grid: the first four fill cells 0 to 3, then the fifth and
        ' sixth reuse cells 0 and 1 in turn.
        Assert.Equal("0 1 2 3 0 1", String.Join(" ", opened.Select(Function(m) m.Groups(1).Value)))
    End Sub

    <Fact>
    Public Sub AspectRatio_FitsSourceInto300x240AndIgnoresBadReply()
        Dim fit = GetType(FormMain).GetMethod("getAspectRatioSize", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Each example holds a "where"-style reply and the expected width and height. For 640x360,
        ' width is the tighter limit: 300/640 gives 360*0.46875 = 168.75, kept as 168. For 24x48,
        ' height limits: 240/48 = 5 gives a width of 120. An unparsable reply leaves 300x240 as
        ' passed.
        For Each example In {({"0 0 640 360", 300, 168}), ({"0 0 24 48", 120, 240}), ({"not a rect", 300, 240})}
            Dim args As Object() = {example(0), 300, 240}
            ' The width and height are ByRef parameters, so Invoke writes the results back into
            ' args.
            fit.Invoke(form, args)
            Assert.Equal(example(1), args(1))
            Assert.Equal(example(2), args(2))
        Next
    End Sub

    <Fact>
    Public Sub SendString_SendsEachLineAndShowsLastReplyOrError()
        PlayLoop("wide.avi")
        ' The blank middle line is expected to be skipped: the log shows no empty command between
        ' the two status commands.
        Find(Of TextBox)("txtCurrentCommand").Text = "status 0 mode" & vbCrLf & vbCrLf & "status 0 length"
        Find(Of Button)("btnSendString").PerformClick()
        Assert.Equal("2000", Find(Of Label)("lblStatus").Text)
        ' Each reply is logged on its own line after "--->", and the status label keeps only the
        ' last reply.
        Assert.EndsWith("status 0 mode" & vbCrLf & "--->playing" & vbCrLf & "status 0 length" & vbCrLf & "--->2000" & vbCrLf, Log())

        Find(Of TextBox)("txtCurrentCommand").Text = "pause 0" & vbCrLf & "status 3 mode"
        Find(Of Button)("btnSendString").PerformClick()
        Assert.Equal("No device is open under that alias.", Find(Of Label)("lblStatus").Text)
        ' "pause 0" returns empty text, so no reply line follows it in the log, while the failed
        ' status command logs MCI's error text.
        Assert.EndsWith("pause 0" & vbCrLf & "status 3 mode" & vbCrLf & "--->No device is open under that alias." & vbCrLf, Log())
        Find(Of TextBox)("txtCurrentCommand").Text = "rewind 0"
        Find(Of Button)("btnSendString").PerformClick()
        Assert.Equal("Unknown command.", Find(Of Label)("lblStatus").Text)
    End Sub

    <Fact>
    Public Sub PauseButton_PausesResumesAndPlaysWithRepeatAfterSeek()
        PlayLoop("wide.avi", "tall.gif")
        Dim pause As Button = Field(Of Button())("btnMediaPause")(1)
        pause.PerformClick()
        Assert.Equal("paused", player.mciSendString("status 1 mode"))
        pause.PerformClick()
        Assert.Equal("playing", player.mciSendString("status 1 mode"))
        ' Scrolling seeks the clip, after which the pause button shows "4", and its next click
        ' must send "play 1 repeat" instead of resuming.
        form.trkMedia_Scroll(Field(Of TrackBar())("trkMedia")(1), EventArgs.Empty)
        Assert.Equal("4", pause.Text)
        pause.PerformClick()
        Assert.EndsWith("play 1 repeat" & vbCrLf, Log())
        Assert.Equal("playing", player.mciSendString("status 1 mode"))
    End Sub

    <Fact>
    Public Sub Trackbar_SeeksToPercentOfLength()
        PlayLoop("wide.avi", "tall.gif", "wide.avi")
        Dim track As TrackBar = Field(Of TrackBar())("trkMedia")(2)
        track.Value = 25
        ' 25 percent of the 2000 reported length gives a seek to 500, which MCI then reports as
        ' the position.
        form.trkMedia_Scroll(track, EventArgs.Empty)
        Assert.Contains("seek 2 to 500", Log())
        Assert.Equal("500", player.mciSendString("status 2 position"))
    End Sub

    <Fact>
    Public Sub AudioBox_SendsSetaudioOffAndOn()
        PlayLoop("wide.avi", "tall.gif", "wide.avi", "tall.gif")
        Dim audio As CheckBox = Field(Of CheckBox())("chkMedia")(3)
        audio.Checked = False
        Assert.EndsWith("setaudio 3 off" & vbCrLf, Log())
        audio.Checked = True
        Assert.EndsWith("setaudio 3 on" & vbCrLf, Log())
    End Sub

    <Fact>
    Public Sub CloseButton_ClosesAliasHidesControlsAndFreesCell()
        PlayLoop("wide.avi", "tall.gif")
        ' Closing cell 1 must close its MCI alias and hide that cell's controls.
        Field(Of Button())("btnMediaClose")(1).PerformClick()
        Assert.Equal("No device is open under that alias.", player.mciSendString("status 1 mode"))
        Assert.False(Field(Of TrackBar())("trkMedia")(1).Visible)
        Assert.False(Field(Of Label())("lblMedia")(1).Visible)
        ' Cell 0 is still in use, so the next clip goes into freed cell 1, the first free cell.
        PlayLoop("wide.avi")
        Assert.Equal("playing", player.mciSendString("status 1 mode"))
        Assert.True(Field(Of Label())("lblMedia")(1).Visible)
    End Sub

    <Fact>
    Public Sub Timer_MovesPlayingTrackbarsAndLeavesPausedOnes()
        PlayLoop("wide.avi", "tall.gif")
        Dim tracks As TrackBar() = Field(Of TrackBar())("trkMedia")
        ' The wait runs the form's timer, which moves each playing trackbar; InRange below checks
        ' that cell 1 had moved past 0 before it was paused.
        Wait(700)
        Field(Of Button())("btnMediaPause")(1).PerformClick()
        Dim pausedAt As Integer = tracks(1).Value
        Dim playingAt As Integer = tracks(0).Value
        Assert.InRange(pausedAt, 1, 100)
        Wait(700)
        ' While paused, cell 1's trackbar must not move, but the playing cell 0 must keep
        ' advancing.
        Assert.Equal(pausedAt, tracks(1).Value)
        Assert.NotEqual(playingAt, tracks(0).Value)
    End Sub

End Class
