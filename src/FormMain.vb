' Drives up to four looping media clips through MCI command strings, laid out in a two-by-two grid
' of 320-pixel cells on panel1. Loading scans the startup folder for media files and builds one
' row of controls per cell. Play opens the selected file into the first free slot, with the slot
' number as the MCI alias. Every handler works out its slot from the sending control's position,
' so the layout and the index formula must agree. A timer polls playing slots to move their
' trackbars and feed subtitle and status text to a popped-out display window.
Imports System.IO

Public Partial Class FormMain
    Inherits Form
    ''' <summary>
    ''' Slot that the next play request fills; it is reset by the free-slot search, wrapped with Mod
    ''' 4 and incremented after each play.
    ''' </summary>
    Private _index As Integer = 0
    ''' <summary>
    ''' Counter bumped on each panel mouse-down and written to debug output.
    ''' </summary>
    Private _nextnum As Integer = 0
    ''' <summary>
    ''' True while a slot is free; play clears a slot's flag and close sets it again, and the timer
    ''' polls only slots whose flag is False.
    ''' </summary>
    Private availnum As Boolean() = {True, True, True, True}
    Private lblMedia As Label() = New Label(3) {}
    Private chkMedia As CheckBox() = New CheckBox(3) {}
    Private trkMedia As TrackBar() = New TrackBar(3) {}
    Private btnMediaPause As Button() = New Button(3) {}
    Private btnMediaClose As Button() = New Button(3) {}
    ''' <summary>
    ''' Raw caption file text per slot, or an empty string when the clip has no caption file.
    ''' </summary>
    Private subtitle As String() = New String(3) {}
    ''' <summary>
    ''' Pop-out display window per slot; it is Nothing while the video is drawn inside panel1.
    ''' </summary>
    Public frmDisplay As FormDisplay() = New FormDisplay(3) {}

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim mediaFiletypes As New List(Of String)(New String() {".mpg", ".gif", ".mp4", ".rmvb", ".avi"})
        Dim rootFolder As String = Application.StartupPath
        ' EndsWith is case-sensitive here, so a file ending in ".MP4" is not listed.
        Dim files As IEnumerable(Of String) = Directory.GetFiles(rootFolder, "*.*", SearchOption.AllDirectories).Where(Function(file As String) mediaFiletypes.Any(Function(ex As String) file.EndsWith(ex)))
        For Each myFile As String In files
            ' Removes the startup folder and its separator to keep a relative path, which play
            ' later joins back with Path.Combine.
            Dim myMediaPath As String = myFile.Substring(rootFolder.Length + 1)
            Me.listBox1.Items.Add(myMediaPath)
        Next

        Me.lblStatus.Text = ""

        For index As Integer = 0 To Me.lblMedia.Length - 1
            Me.lblMedia(index) = New Label()
            Me.lblMedia(index).ForeColor = Color.Green
            Me.panel1.Controls.Add(Me.lblMedia(index))
            Me.lblMedia(index).Visible = True
            ' Cell origin is column*320+10, row*320+10, so slot 3 sits at 330,330; every control
            ' in the cell stays inside that 320-pixel square, which the handlers' index formula
            ' depends on.
            Me.lblMedia(index).Left = ((index Mod 2) * 320) + 10
            Me.lblMedia(index).Top = ((index \ 2) * 320) + 10
            Me.lblMedia(index).MinimumSize = New System.Drawing.Size(300, 30)
            AddHandler Me.lblMedia(index).MouseDoubleClick, AddressOf Me.lblMedia_MouseDoubleClick

            Me.chkMedia(index) = New CheckBox()
            Me.panel1.Controls.Add(Me.chkMedia(index))
            Me.chkMedia(index).Left = Me.lblMedia(index).Left
            Me.chkMedia(index).Top = Me.lblMedia(index).Top + 25
            Me.chkMedia(index).Text = ("Audio on?")
            Me.chkMedia(index).Width = 80
            Me.chkMedia(index).Checked = True
            Me.chkMedia(index).Visible = False
            AddHandler Me.chkMedia(index).CheckedChanged, AddressOf Me.chkMedia_CheckedChanged

            Me.trkMedia(index) = New TrackBar()
            Me.panel1.Controls.Add(Me.trkMedia(index))
            Me.trkMedia(index).Top = Me.chkMedia(index).Top
            Me.trkMedia(index).Left = Me.chkMedia(index).Left + Me.chkMedia(index).Width
            ' Trackbar width is 300-80-10-50 = 160, which leaves room for the two 22-pixel buttons
            ' within the 300-pixel cell width.
            Me.trkMedia(index).Width = 300 - Me.chkMedia(index).Width - 10 - 50
            Me.trkMedia(index).Visible = False
            Me.trkMedia(index).Minimum = 0
            Me.trkMedia(index).Maximum = 100
            Me.trkMedia(index).Value = 0
            AddHandler Me.trkMedia(index).Scroll, AddressOf Me.trkMedia_Scroll

            Me.btnMediaPause(index) = New Button()
            Me.btnMediaPause(index).Size = New Drawing.Size(22, 22)
            Me.btnMediaPause(index).Font = New System.Drawing.Font("Webdings", 9, FontStyle.Regular)
            Me.btnMediaPause(index).TextAlign = ContentAlignment.MiddleCenter
            ' A Nothing tag means the clip is playing and the button offers pause; a string tag
            ' holds the MCI verb the next click sends.
            Me.btnMediaPause(index).Tag = Nothing
            If (Me.btnMediaPause(index).Tag IsNot Nothing) Then
                Me.btnMediaPause(index).Text = "4" 'play
            Else
                Me.btnMediaPause(index).Text = ";" ' pause
            End If
            Me.btnMediaPause(index).Visible = False
            Me.panel1.Controls.Add(Me.btnMediaPause(index))
            Me.btnMediaPause(index).Left = Me.trkMedia(index).Left + Me.trkMedia(index).Width + 5
            Me.btnMediaPause(index).Top = Me.trkMedia(index).Top + 5
            AddHandler Me.btnMediaPause(index).Click, AddressOf Me.btnMediaPause_Click

            Me.btnMediaClose(index) = New Button()
            Me.btnMediaClose(index).Size = New Drawing.Size(22, 22)
            Me.btnMediaClose(index).Font = New System.Drawing.Font("Webdings", 9, FontStyle.Regular)
            Me.btnMediaClose(index).TextAlign = ContentAlignment.MiddleCenter
            Me.btnMediaClose(index).Tag = Nothing
            Me.btnMediaClose(index).Text = "r" ' close
            Me.btnMediaClose(index).Visible = False
            Me.panel1.Controls.Add(Me.btnMediaClose(index))
            Me.btnMediaClose(index).Left = Me.trkMedia(index).Left + Me.trkMedia(index).Width + 5 + 22
            Me.btnMediaClose(index).Top = Me.trkMedia(index).Top + 5
            AddHandler Me.btnMediaClose(index).Click, AddressOf Me.btnMediaClose_Click

        Next
        Me.lblStatus.Text = ""
        Me.timer1.Enabled = True
    End Sub

    Public Sub trkMedia_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Slot index is row*2+column from the control's position; for slot 3's trackbar at Left
        ' 410, Top 355 this gives (355\320)*2 + 410\320 = 3.
        Dim x = CType(sender, TrackBar).Left
        Dim y = CType(sender, TrackBar).Top
        Dim seek_alias = ((y \ 320) * 2) + (x \ 320)

        Dim player = New MciPlayer()
        Dim mciString As String
        Dim len As String
        Dim lenInt As Integer
        Dim toPlay As Integer


        mciString = "status " & seek_alias & " length"
        len = player.mciSendString(mciString)
        LogPcommand(mciString)
        LogPcommand("--->" & len)
        lenInt = Integer.Parse(len)
        ' Trackbar runs 0 to 100, so the target is that percentage of the length; 40 on a 5000
        ' length gives 2000.
        toPlay = (CType(sender, TrackBar).Value * lenInt) \ 100

        mciString = "pause " & seek_alias
        player.mciSendString(mciString)
        LogPcommand(mciString)

        mciString = "seek " & seek_alias & " to " & toPlay
        player.mciSendString(mciString)
        LogPcommand(mciString)
        ' After the seek the button shows play and holds "play", so the next click sends "play N
        ' repeat".
        btnMediaPause(seek_alias).Tag = "play"
        btnMediaPause(seek_alias).Text = "4"
    End Sub

    Private Sub btnMediaClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim x = CType(sender, Button).Left
        Dim y = CType(sender, Button).Top
        Dim close_alias = ((y \ 320) * 2) + (x \ 320)

        ' A popped-out video goes back into its cell first, so its display window closes too.
        If frmDisplay(close_alias) IsNot Nothing Then
            lblMedia_MouseDoubleClick(lblMedia(close_alias), Nothing)
        End If
        Dim mciString As String
        ' Sending close to the alias releases the MCI device, so the slot's alias can be opened
        ' again by a later play.
        mciString = "close " & close_alias
        Dim player = New MciPlayer()
        player.mciSendString(mciString)
        LogPcommand(mciString)

        btnMediaClose(close_alias).Visible = False
        btnMediaPause(close_alias).Visible = False
        trkMedia(close_alias).Visible = False
        lblMedia(close_alias).Visible = False
        chkMedia(close_alias).Visible = False
        ' Marks the slot free again, so the next play search can pick it and the timer stops
        ' polling it.
        availnum(close_alias) = True
    End Sub

    Public Sub btnMediaPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim x = CType(sender, Button).Left
        Dim y = CType(sender, Button).Top
        Dim pp_alias = ((y \ 320) * 2) + (x \ 320)

        Dim mciString = ""
        Dim player = New MciPlayer()
        ' A tag of "resume" or "play" is sent as the verb; "play" also gets "repeat" so looping
        ' continues.
        If Not CType(sender, Button).Tag Is Nothing Then
            Dim extraCommands As String = ""

            Dim senderTagToString = CType(sender, Button).Tag.ToString()
            If senderTagToString = "play" Then
                extraCommands = "repeat"
            End If
            mciString = CType(sender, Button).Tag.ToString() & " " & pp_alias & " " & extraCommands
            CType(sender, Button).Tag = Nothing
            CType(sender, Button).Text = ";"
        Else
            ' Playing clip: pause it and store "resume" so the next click continues from the same
            ' spot.
            mciString = "pause " & pp_alias
            CType(sender, Button).Tag = "resume"
            CType(sender, Button).Text = "4"
        End If
        player.mciSendString(mciString)
        LogPcommand(mciString)
    End Sub

    Private Sub chkMedia_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim x = CType(sender, CheckBox).Left
        Dim y = CType(sender, CheckBox).Top
        Dim chk_alias = ((y \ 320) * 2) + (x \ 320) 'row*2+col

        Dim mciString As String = ""
        ' Builds "setaudio N on" or "setaudio N off" from the new checked state.
        mciString = "setaudio " & chk_alias & If(CType(sender, CheckBox).Checked, " on", " off")
        Dim player = New MciPlayer()
        player.mciSendString(mciString)
        LogPcommand(mciString)
        CType(sender, CheckBox).Refresh()
    End Sub

    ''' <summary>
    ''' Fits a video into a box passed in width and height, shrinking whichever side overflows.
    ''' source is the MCI "where ... source" reply "x y w h", so parts 2 and 3 are the native size.
    ''' A 640x360 clip (1.78) in 300x240 (1.25) gives height trunc(300/1.78) = 168; a 480x480 clip
    ''' (1.0) gives width 240. On any parse failure both values are left unchanged.
    ''' </summary>
    Private Sub getAspectRatioSize(ByVal source As String, ByRef width As Integer, ByRef height As Integer)
        Try

            Dim splitter() As String = source.Split(" "c)

            Dim haspect As Single = Single.Parse(splitter(2)) / Single.Parse(splitter(3))

            Dim maxaspect As Single = CType(width, Single) / CType(height, Single)

            If haspect < maxaspect Then
                'height is the limit
                width = CInt(Math.Truncate(height * haspect))
            Else
                height = CInt(Math.Truncate(width / haspect))
            End If
        Catch
            'ignore error
        End Try
    End Sub

    ''' <summary>
    ''' Appends a line to the command log, then moves the caret to the end and scrolls so the newest
    ''' entry stays in view.
    ''' </summary>
    Private Sub LogPcommand(ByVal Pcommand As String)
        Me.txtCommandLog.Text += Pcommand & vbCrLf
        Me.txtCommandLog.SelectionStart = Me.txtCommandLog.Text.Length
        Me.txtCommandLog.ScrollToCaret()
    End Sub

    Private Sub btnPlayLoop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlayLoop.Click
        Dim mcistring As String
        Dim status As String
        Dim trimmedLen As String
        Dim lblMediaDisplayInfo As String
        Dim wid As Integer
        Dim hei As Integer
        ' Nothing is played when no file is selected in the list.
        If Me.listBox1.SelectedIndex < 0 Then
            Return
        End If

        Dim i As Integer = 0

        ' Takes the lowest free slot and marks it busy.
        While i < 4
            If Me.availnum(i) Then
                _index = i
                Me.availnum(i) = False
                Exit While
            End If
            i += 1
        End While
        ' When no slot is free, _index keeps its value from the last play, which may be 4 after
        ' the increment at the end; Mod 4 wraps it, so with all four busy slot 0 is reused.
        _index = _index Mod 4
        Me.availnum(_index) = False
        Dim txtfilepath As String = Me.listBox1.Items(Me.listBox1.SelectedIndex).ToString()
        ' Caption file is the media path with its extension replaced, so "clips\a.mp4" looks for
        ' "clips\a.cap.txt" under the startup folder.
        Dim searchexp As String = txtfilepath.Substring(0, txtfilepath.LastIndexOf(".")) + ".cap.txt"
        If File.Exists((Application.StartupPath & "\") + searchexp) Then
            Me.subtitle(Me._index) = File.ReadAllText((Application.StartupPath & "\") + searchexp)
        Else
            Me.subtitle(Me._index) = ""
        End If

        Dim player = New MciPlayer()
        ' Closes any clip still open under this alias, so a reused slot can be opened again.
        mcistring = "close " & _index
        player.mciSendString(mcistring)
        LogPcommand(mcistring)
        ' Opens the file, found under the startup folder, with the mpegvideo device as a child
        ' window of panel1, using the slot number as the alias.
        mcistring = "open mpegvideo!""" & Path.Combine(Application.StartupPath, txtfilepath) & """ alias " & _index & " parent " & panel1.Handle.ToString() & " style child"
        player.mciSendString(mcistring)
        LogPcommand(mcistring)

        mcistring = "where " & _index & " source"
        status = player.mciSendString(mcistring)
        LogPcommand(mcistring)
        LogPcommand("-->" & status)
        ' Starting box is 300x240, which getAspectRatioSize reduces to fit the clip's own aspect
        ' ratio.
        wid = 300
        hei = 240
        getAspectRatioSize(status, wid, hei)

        ' Places the video at column*320+10 and row*320+80, below the cell's label and control
        ' row; slot 3 goes to 330,400.
        mcistring = "put " & _index & " window at " & ((_index Mod 2) * 320 + 10) & " " & ((_index \ 2) * 320 + 80) & " " & wid & " " & hei
        player.mciSendString(mcistring)
        LogPcommand(mcistring)

        mcistring = "play " & _index & " repeat"

        player.mciSendString(mcistring)
        LogPcommand(mcistring)

        mcistring = "status " & _index & " length"
        trimmedLen = player.mciSendString(mcistring)
        LogPcommand(mcistring)
        LogPcommand("--->" & trimmedLen)
        ' Second line of the label is the file's relative path, which the pop-out uses as its
        ' window title.
        lblMediaDisplayInfo = "Alias:" & _index & ", Length:" + trimmedLen + " ms or frames " & vbCrLf & Me.listBox1.Items(Me.listBox1.SelectedIndex).ToString()

        Me.lblMedia(_index).Text = lblMediaDisplayInfo
        Me.lblMedia(_index).Tag = Nothing
        Me.lblMedia(_index).Visible = True
        Me.lblMedia(_index).Refresh()
        Me.chkMedia(_index).Visible = True
        ' Setting Checked resets audio to on through chkMedia_CheckedChanged, matching the newly
        ' opened device.
        Me.chkMedia(_index).Checked = True
        Me.trkMedia(_index).Visible = True
        Me.btnMediaPause(_index).Visible = True
        Me.btnMediaPause(_index).Tag = Nothing
        Me.btnMediaPause(_index).Text = ";"

        Me.btnMediaClose(_index).Visible = True
        Me.btnMediaClose(_index).Text = "r"

        ' Next play starts from the slot after this one unless the free-slot search finds a lower
        ' one.
        _index += 1
    End Sub

    Private Sub btnSendString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendString.Click
        Dim player As New MciPlayer()
        ' Each non-empty line is sent as its own MCI command, with CRLF or LF breaks both
        ' accepted.
        Dim splitter() As String = Me.txtCurrentCommand.Text.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each cmd As String In splitter
            ' lblStatus holds the reply to the last command sent, which the pop-out code reads
            ' after calling this method.
            Me.lblStatus.Text = player.mciSendString(cmd)
            LogPcommand(cmd)
            If Me.lblStatus.Text <> "" Then
                LogPcommand("--->" & Me.lblStatus.Text)
            End If
        Next
    End Sub

    Public Sub lblMedia_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim x = CType(sender, Label).Left
        Dim y = CType(sender, Label).Top
        ' Same row*2+column slot formula as the other handlers; the label's Top and Left are the
        ' cell origin.
        Dim index = ((y \ 320) * 2) + (x \ 320)

        Dim player As MciPlayer = New MciPlayer()
        Dim status As String

        ' A Nothing tag means the video is still drawn inside panel1, so this double-click pops it
        ' out; "popped" means it restores it.
        If CType(sender, Label).Tag Is Nothing Then
            Dim hWnd As Integer
            Dim mciString As String = ""
            ' Create the FormDisplay object to show the video.
            Me.frmDisplay(index) = New FormDisplay()
            Me.frmDisplay(index).Visible = False
            Me.frmDisplay(index).Alias = index
            'get window handle 
            mciString = "status " & index & " window handle"
            status = player.mciSendString(mciString)
            LogPcommand(mciString)
            LogPcommand("-->" & status)
            Me.frmDisplay(index).CallerHandle = Integer.Parse(status)

            mciString = "where " & index & " destination"
            Dim dest = player.mciSendString(mciString)
            LogPcommand(mciString)
            LogPcommand("-->" & dest)
            Me.frmDisplay(index).CallerDestinationRect = dest

            Me.frmDisplay(index).CallerParent = Me
            Me.frmDisplay(index).Caller = sender
            Me.frmDisplay(index).CallerPausePlayButton = Me.btnMediaPause(index)
            Me.frmDisplay(index).CallerAudioCheckBox = Me.chkMedia(index)
            Me.frmDisplay(index).CallerTrackBar = Me.trkMedia(index)

            hWnd = CType(Me.frmDisplay(index).Handle, Integer)
            ' Sending through the command box also logs the command and leaves the MCI reply in
            ' lblStatus.
            mciString = "window " & index & " handle " & hWnd

            Me.txtCurrentCommand.Text = mciString
            Me.txtCurrentCommand.Refresh()
            btnSendString_Click(Nothing, Nothing)

            mciString = "where " & index & " source"
            Dim src = player.mciSendString(mciString)
            LogPcommand(mciString)
            LogPcommand("-->" & src)


            Dim splitter() As String = src.Split(" "c)

            Dim labelLines() As String = CType(sender, Label).Text.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

            Me.frmDisplay(index).Text = labelLines(1)

            ' Pop-out window takes the clip's native width and height from the "x y w h" source
            ' reply.
            Me.frmDisplay(index).Width = Integer.Parse(splitter(2))
            Me.frmDisplay(index).Height = Integer.Parse(splitter(3))

            Me.frmDisplay(index).Show()
            ' Tag is set only when the window command gave an empty reply, so the label switches
            ' to restore mode only after a clean redirect.
            If Me.lblStatus.Text = "" Then
                CType(sender, Label).Tag = "popped"
            End If
        Else
            Dim mciString As String
            ' Restore sends two lines, giving output back to the saved window handle and then to
            ' the saved destination rectangle.
            mciString = "window " & index & " handle " & Convert.ToString(Me.frmDisplay(index).CallerHandle)
            mciString = mciString + vbNewLine + "put " & index & " destination at " & Convert.ToString(Me.frmDisplay(index).CallerDestinationRect)
            Me.txtCurrentCommand.Text = mciString
            Me.txtCurrentCommand.Refresh()
            btnSendString_Click(Nothing, Nothing)

            ' fTp is disposed along with the form, and the slot is set back to Nothing so the
            ' timer and close handler see no pop-out.
            Me.frmDisplay(index).Hide()
            Me.frmDisplay(index).fTp.Dispose()
            Me.frmDisplay(index).Dispose()
            Me.frmDisplay(index) = Nothing
            CType(sender, Label).Tag = Nothing
        End If
    End Sub

    Private Sub timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer1.Tick
        ' Timer is stopped while the slots are polled, so the next tick cannot start before the
        ' MCI replies for this one are handled.
        timer1.Enabled = False
        Dim player = New MciPlayer()
        Dim mciString As String = ""
        Dim status As String = Nothing
        Dim position As String
        Dim length As String
        Dim postInt As Integer
        Dim lengthInt As Integer
        Dim pcentInt As Integer
        Dim subtitle As String
        Dim index As Integer = 0

        While index < 4
            ' Only busy slots are queried, and only those reporting "playing" are updated, so
            ' paused or stopped clips keep their trackbar position.
            If Not Me.availnum(index) Then
                mciString = "status " & index & " mode"
                status = player.mciSendString(mciString)
                If status = "playing" Then
                    mciString = "status " & index & " position"
                    position = player.mciSendString(mciString)
                    postInt = Integer.Parse(position)

                    mciString = "status " & index & " length"
                    length = player.mciSendString(mciString)
                    lengthInt = Integer.Parse(length)

                    ' Position as a percentage of length for the 0-100 trackbar; position 1500 of
                    ' 6000 gives 25.
                    pcentInt = CInt(Math.Truncate(CType(postInt * 100, Single) / CType(lengthInt, Single)))
                    Me.trkMedia(index).Value = pcentInt
                    Me.trkMedia(index).Refresh()

                    subtitle = Me.GetSubTitleText(index, postInt)
                    ' Status and subtitle text go only to a popped-out window that has an fTp.
                    If Me.frmDisplay(index) IsNot Nothing Then
                        If Me.frmDisplay(index).fTp IsNot Nothing Then
                            Me.frmDisplay(index).fTp.statusText = position + " " + length
                            Me.frmDisplay(index).fTp.subtitleText = subtitle
                            Me.frmDisplay(index).fTp.Refresh()
                        End If
                    End If
                End If
            End If
            index += 1
        End While
        timer1.Enabled = True
    End Sub

    Private Function GetSubTitleText(ByVal [alias] As Integer, ByVal pos As Integer) As String
        If Me.subtitle([alias]) = "" Then
            Return ""
        End If
        Dim splitter() As String = Me.subtitle([alias]).Split(New String() {vbCrLf}, StringSplitOptions.None)
        For index As Integer = splitter.Length - 1 To 0 Step -1
            Dim splitNums() As String = splitter(index).Split(New String() {"@#@"}, StringSplitOptions.None)
            If splitNums.Length < 2 Then
                Continue For
            End If
            Try
                Dim postInt = Integer.Parse(splitNums(0))
                If (postInt <= pos) Then
                    If splitNums.Length >= 1 Then
                        Return splitNums(1)
                    Else
                        Return ""
                    End If
                End If
            Catch
                Return ""
            End Try
        Next
        Return ""
    End Function

    Private Sub panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles panel1.Paint
        ' Draws the cross that divides the panel into the four 320-pixel cells used by the slots.
        e.Graphics.DrawLine(System.Drawing.Pens.Black, panel1.Width \ 2, 0, panel1.Width \ 2, panel1.Height)
        e.Graphics.DrawLine(System.Drawing.Pens.Black, 0, panel1.Height \ 2, panel1.Width, panel1.Height \ 2)
    End Sub

    Private Sub panel1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles panel1.MouseDown
        ' Interlocked.Increment returns the new count, so each mouse-down logs a number one higher
        ' than the last.
        Debug.Write("md " & System.Threading.Interlocked.Increment(_nextnum))
    End Sub
End Class
