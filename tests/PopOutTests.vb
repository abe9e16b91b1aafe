''' <summary>
''' The pop-out's jobs: FormDisplay with its FormTransparent overlay, and ScreenCapture, with the
''' user32 and gdi32 stand-ins in stubs/.
''' </summary>
Public Class PopOutTests
    Inherits FormMainFixture

    ''' <summary>Plays wide.avi in cell 0 and double-clicks its label; returns the pop-out.</summary>
    Private Function PopOut() As FormDisplay
        PlayLoop("wide.avi")
        ' The handler is called directly with Nothing for the event args; the pop-out it makes is
        ' read from frmDisplay by cell index.
        form.lblMedia_MouseDoubleClick(Field(Of Label())("lblMedia")(0), Nothing)
        Return form.frmDisplay(0)
    End Function

    ''' <summary>
    ''' Raises an event of the overlay (OnActivated, OnResize) as Mono does when the window manager
    ''' activates or resizes it: here no window manager runs.
    ''' </summary>
    Private Shared Sub Raise(ByVal overlay As FormTransparent, ByVal onEvent As String)
        ' OnActivated and OnResize are protected members of Form, so they are reached by
        ' reflection and invoked on the overlay.
        GetType(Form).GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(overlay, {EventArgs.Empty})
    End Sub

    ''' <summary>Clicks the display with the right button and returns the message it shows.</summary>
    Private Shared Function RightClick(ByVal display As FormDisplay) As String
        Dim message As String = Nothing
        ' MouseUp with the right button shows a modal message box, so the timer must be started
        ' before the call; its ticks run during that modal loop.
        Using closer As New Timer()
            closer.Interval = 100
            AddHandler closer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                            ' The private msgbox_text field identifies Mono's
                                            ' message box form among the open forms; its text is
                                            ' read, then the box is closed so the call can return.
                                            Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                            If text IsNot Nothing Then
                                                message = CStr(text.GetValue(box))
                                                box.Close()
                                            End If
                                        Next
                                    End Sub
            closer.Start()
            display.FormDisplay_MouseUp(display, New MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0))
        End Using
        Return message
    End Function

    <Fact>
    Public Sub PopOut_MovesVideoIntoDisplayAndBack()
        Dim display As FormDisplay = PopOut()
        Dim label As Label = Field(Of Label())("lblMedia")(0)
        Dim panelHandle As String = Find(Of Panel)("panel1").Handle.ToString()
        Assert.Equal(Path.Combine("clips", "wide.avi"), display.Text)
        Assert.Equal(New Size(64, 48), display.Size)
        ' After popping out, MCI must draw into the display's window, and the overlay must be
        ' visible with its logo loaded.
        Assert.Equal(display.Handle.ToString(), player.mciSendString("status 0 window handle"))
        Assert.True(display.fTp.Visible)
        Assert.NotNull(GetType(FormTransparent).GetField("logo", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(display.fTp))

        ' A second double-click on the label moves the video back into panel1, restores the
        ' 300x225 destination, hides the display and clears its slot.
        form.lblMedia_MouseDoubleClick(label, Nothing)
        Assert.Equal(panelHandle, player.mciSendString("status 0 window handle"))
        Assert.Equal("0 0 300 225", player.mciSendString("where 0 destination"))
        Assert.False(display.Visible)
        Assert.Null(form.frmDisplay(0))

        form.lblMedia_MouseDoubleClick(label, Nothing)
        ' Closing only the overlay of a fresh pop-out must also give the video back to the panel
        ' and clear the label's Tag.
        form.frmDisplay(0).fTp.Close()
        Assert.Equal(panelHandle, player.mciSendString("status 0 window handle"))
        Assert.Null(label.Tag)
    End Sub

    <Fact>
    Public Sub Overlay_ShowsPositionAndCaptionAndCarriesDisplay()
        Dim display As FormDisplay = PopOut()
        ' Activating the overlay starts its updates; after 700 ms statusText should read the
        ' position, then the length of 2000.
        Raise(display.fTp, "OnActivated")
        Wait(700)
        Dim status As String() = display.fTp.statusText.Split(" "c)
        Assert.Equal("2000", status(1))
        ' The expected caption depends on whether the position has reached 1000: "second" from
        ' there on, "first" before it.
        Assert.Equal(If(Integer.Parse(status(0)) >= 1000, "second", "first"), display.fTp.subtitleText)

        ' Moving the overlay must move the display to the same point, and resizing it must size
        ' the display to the overlay's client area and set MCI's destination to that size.
        display.fTp.Location = New Point(200, 150)
        Wait(100)
        Assert.Equal(New Point(200, 150), display.Location)
        display.fTp.Size = New Size(400, 300)
        Wait(100)
        Raise(display.fTp, "OnResize")
        Assert.Equal(display.fTp.ClientSize, display.Size)
        Assert.Equal("0 0 " & display.Width & " " & display.Height, player.mciSendString("where 0 destination"))
    End Sub

    <Fact>
    Public Sub Captions_FollowThePosition()
        Dim subtitle As String() = Field(Of String())("subtitle")
        Dim caption = Function(text As String, position As Integer)
                          subtitle(0) = text
                          Return GetType(FormMain).GetMethod("GetSubTitleText", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {0, position})
                      End Function
        ' Caption lines take the form time@#@text; a line with no separator is skipped, and the
        ' caption is that of the last time not later than the position.
        Dim captions As String = "500@#@first" & vbCrLf & "no time here" & vbCrLf & "1500@#@second"
        ' At 100 no caption time has been reached yet, so the result is empty; at 1000 "first"
        ' applies, and at 2000 "second".
        Assert.Equal("", caption(captions, 100))
        Assert.Equal("first", caption(captions, 1000))
        Assert.Equal("second", caption(captions, 2000))
        ' A line whose time is not a number makes the whole result empty, even though "first"
        ' would apply at 1000.
        Assert.Equal("", caption("500@#@first" & vbCrLf & "soon@#@later", 1000))
        Assert.Equal("", caption("", 1000))
    End Sub

    <Fact>
    Public Sub Keys_PauseSeekAndFullScreen()
        Dim display As FormDisplay = PopOut()
        display.FormDisplay_KeyPress(display, New KeyPressEventArgs(" "c))
        Assert.Equal("paused", player.mciSendString("status 0 mode"))
        display.FormDisplay_KeyPress(display, New KeyPressEventArgs(" "c))
        Assert.Equal("playing", player.mciSendString("status 0 mode"))

        Dim track As TrackBar = Field(Of TrackBar())("trkMedia")(0)
        track.Value = 50
        ' Right and Left step the trackbar by 2 percent, then seek and play again: 52 percent of
        ' 2000 gives 1040, and 50 percent gives 1000.
        display.FormDisplay_KeyUp(display, New KeyEventArgs(Keys.Right))
        Assert.Equal(52, track.Value)
        Assert.EndsWith("seek 0 to 1040" & vbCrLf & "play 0 repeat" & vbCrLf, Log())
        Assert.Equal("playing", player.mciSendString("status 0 mode"))
        display.FormDisplay_KeyUp(display, New KeyEventArgs(Keys.Left))
        Assert.Equal(50, track.Value)
        Assert.EndsWith("seek 0 to 1000" & vbCrLf & "play 0 repeat" & vbCrLf, Log())

        ' F11 switches the overlay between no border and a sizable border.
        display.FormDisplay_KeyUp(display, New KeyEventArgs(Keys.F11))
        Assert.Equal(FormBorderStyle.None, display.fTp.FormBorderStyle)
        display.FormDisplay_KeyUp(display, New KeyEventArgs(Keys.F11))
        Assert.Equal(FormBorderStyle.Sizable, display.fTp.FormBorderStyle)
    End Sub

    <Fact>
    Public Sub Mouse_LeftTogglesAudioRightSavesNumberedCaptures()
        Dim display As FormDisplay = PopOut()
        ' A left click toggles cell 0's audio check box, which sends setaudio off.
        display.FormDisplay_MouseUp(display, New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
        Assert.False(Field(Of CheckBox())("chkMedia")(0).Checked)
        Assert.EndsWith("setaudio 0 off" & vbCrLf, Log())

        Dim first As String = RightClick(display)
        Dim second As String = RightClick(display)
        ' Each right click reports a capture named by 14 digits and a counter; the second counter
        ' must be one more than the first.
        Dim pattern As String = "^Capture to (\d{14})_(\d+)\.jpg from window handle " & display.Handle.ToString() & "$"
        Dim names = {first, second}.Select(Function(m) System.Text.RegularExpressions.Regex.Match(m, pattern)).ToList()
        Assert.True(names.All(Function(m) m.Success))
        Assert.Equal(Integer.Parse(names(0).Groups(2).Value) + 1, Integer.Parse(names(1).Groups(2).Value))
        For Each name In names
            Dim file As String = Path.Combine(Application.StartupPath, name.Groups(1).Value & "_" & name.Groups(2).Value & ".jpg")
            ' Image.FromFile keeps the file open until disposal, so Using must end before the file
            ' is deleted.
            Using saved As Image = Image.FromFile(file)
                Assert.Equal(display.ClientSize, saved.Size)
            End Using
            IO.File.Delete(file)
        Next
    End Sub

    <Fact>
    Public Sub ScreenCapture_SavesScreenAndWindowOrFails()
        form.Show()
        ' The wait lets the form paint, so the window capture holds its background rather than
        ' unpainted pixels.
        Wait(200)
        Dim capture As New ScreenCapture()
        Dim file As String = Path.Combine(Application.StartupPath, "capture.png")
        capture.CaptureScreenToFile(file, Imaging.ImageFormat.Png)
        Using saved As Image = Image.FromFile(file)
            Assert.Equal(Screen.PrimaryScreen.Bounds.Size, saved.Size)
        End Using
        ' The same file is overwritten; the screen image was disposed first, so it no longer holds
        ' the file open.
        capture.CaptureWindowToFile(form.Handle, file, Imaging.ImageFormat.Png)
        Using saved As New Bitmap(file)
            Assert.Equal(form.ClientSize, saved.Size)
            ' A pixel 5 from the bottom-right corner is expected to match the form's BackColor.
            Assert.Equal(form.BackColor.ToArgb(), saved.GetPixel(saved.Width - 5, saved.Height - 5).ToArgb())
        End Using
        IO.File.Delete(file)
        ' CaptureWindow must throw for that handle value rather than return an image.
        Assert.ThrowsAny(Of Exception)(Function() capture.CaptureWindow(New IntPtr(&H7FFFFFF0)))
    End Sub

End Class
