Public Class FormDisplay

    ''' <summary>
    ''' Shared by every FormDisplay, so capture numbering continues across windows and across F11
    ''' presses.
    ''' </summary>
    Shared _nextnum As Integer = 0

    Const WM_NCHITTEST As Integer = &H84
    Const HTTRANSPARENT As Integer = -1

    Public fTp As New FormTransparent
    ''' <summary>
    ''' -1 means no MCI device alias has been assigned yet.
    ''' </summary>
    Private _alias As Integer = -1

    Private _callerHandle As Integer
    Private _callerDestinationRect As String
    Private _callerParent As FormMain
    Private _caller As Object
    Private _callerPausePlayButton As Object
    Private _callerAudioCheckBox As Object
    Private _callerTrackBar As Object


    ''' <summary>
    ''' for backwards compatibility 
    ''' </summary>
    ''' <value>a reference to the form's trackbar</value>
    ''' <returns>reference to the form's trackbar</returns>
    Public Property CallerTrackBar() As Object
        Get
            Return _callerTrackBar
        End Get
        Set(ByVal value As Object)
            _callerTrackBar = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets a reference to the audio checkbox in the caller
    ''' </summary>
    ''' <value>selected Boolean value of the audio checkbox in the caller</value>
    ''' <returns>Boolean value of the audio checkbox in the caller</returns>
    Public Property CallerAudioCheckBox() As Object
        Get
            Return _callerAudioCheckBox
        End Get
        Set(ByVal value As Object)
            _callerAudioCheckBox = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the caller's pause play button (to emulate pressing the play and pause button)
    ''' </summary>
    ''' <value>reference to the caller's pause play button object</value>
    ''' <returns>reference to the caller's pause play button object</returns>
    Public Property CallerPausePlayButton() As Object
        Get
            Return _callerPausePlayButton
        End Get
        Set(ByVal value As Object)
            _callerPausePlayButton = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets a reference to the object that called this form (typically the pictureBox
    ''' </summary>
    ''' <value>a reference to the calling picturebox object</value>
    ''' <returns>a reference to the calling picturebox object</returns>
    Public Property Caller() As Object
        Get
            Return _caller
        End Get
        Set(ByVal value As Object)
            _caller = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets a reference to the parent form of the caller
    ''' </summary>
    ''' <value>caller's parent form</value>
    ''' <returns>caller's parent form</returns>
    Public Property CallerParent() As FormMain
        Get
            Return _callerParent
        End Get
        Set(ByVal value As FormMain)
            _callerParent = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or set the destination rectangle properties of the caller
    ''' </summary>
    ''' <value>caller's destination rectangle properties</value>
    ''' <returns>caller's destination rectangle properties</returns>
    Public Property CallerDestinationRect() As String
        Get
            Return _callerDestinationRect
        End Get
        Set(ByVal value As String)
            _callerDestinationRect = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the caller's handle
    ''' </summary>
    ''' <value>caller's handle</value>
    ''' <returns>caller's handle</returns>
    Public Property CallerHandle() As Integer
        Get
            Return _callerHandle
        End Get
        Set(ByVal value As Integer)
            _callerHandle = value
        End Set
    End Property


    Public Property [Alias]() As Integer
        Get
            Return _alias
        End Get
        Set(ByVal value As Integer)
            _alias = value
        End Set
    End Property


    Dim _isfullscreen As Boolean = False


    Public Sub New()

        ' This call is required by the windows form designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Private Sub FormDisplay_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout

    End Sub


    ''' <summary>
    ''' If the RMB was pressed, this creates a screen capture of this form; if the LMB was pressed, 
    ''' we toggle the selected video/audio player
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub FormDisplay_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Debug.Write("mouseup ")
        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            Dim sc As New ScreenCapture
            ' "hh" is the 12-hour hour. The _nextnum suffix keeps file names apart when the
            ' timestamp repeats.
            Dim fileName = Date.Now.ToString("yyyyMMddhhmmss")
            Try
                sc.CaptureWindowToFile(Me.Handle, IO.Path.Combine(Application.StartupPath, _
                  fileName & "_" & _nextnum & ".jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)
                MessageBox.Show("Capture to " & fileName & "_" & _nextnum & _
                                ".jpg from window handle " & _
                                Me.Handle.ToString())
                ' The counter only advances after the save and the message have succeeded. A
                ' failed capture reuses the number.
                _nextnum += 1
            Catch
                MessageBox.Show("Capture failed for window handle " & _
                                Me.Handle.ToString())
            End Try
        End If

        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            ' CallerAudioCheckBox must already be set to a CheckBox, or the cast or the Checked
            ' access throws on a left click.
            CType(CallerAudioCheckBox, CheckBox).Checked = Not CType(CallerAudioCheckBox, CheckBox).Checked
        End If
    End Sub


    ''' <summary>
    ''' Resizes the video playback device and screen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub FormDisplay_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        ' The alias stays -1 until a device is assigned, so resizes before that, including those
        ' during form creation, send no MCI command.
        If _alias < 0 Then
            Exit Sub
        End If
        Dim player As New MciPlayer
        Dim requestString As String = ""
        ' With no border, Width and Height match the client area, so the video fills the whole
        ' form.
        If FormBorderStyle = System.Windows.Forms.FormBorderStyle.None Then
            requestString = "put " & _alias & " destination at 0 0 " &
                        Me.Width & " " & Me.Height
        Else
            ' A bordered window trims the destination instead. A 300x300 window sends "put 3
            ' destination at 0 0 296 270" for alias 3.
            requestString = "put " & _alias & " destination at 0 0 " & _
                Me.Width - 4 & " " &
                Me.Height - 30
        End If
        player.mciSendString(requestString)
    End Sub

    Private Sub FormDisplay_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
    End Sub


    ''' <summary>
    ''' stops whatever is happening in the video window
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub FormDisplay_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDoubleClick
        Debug.Write("double click ")
    End Sub


    ''' <summary>
    ''' when the display is closed by the user we stop the viewing the video device, to prevent "holding up"
    ''' the other devices
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub FormDisplay_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing goes through the parent's double-click handler with Nothing as the event args.
        ' CallerParent and Caller must be set before the form closes.
        CallerParent.lblMedia_MouseDoubleClick(Caller, Nothing)
    End Sub


    ''' <summary>
    ''' Acts as the play button for playing and pausing the video
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub FormDisplay_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = " "c Then
            ' CallerParent and CallerPausePlayButton must be set, because Space calls the parent's
            ' handler directly.
            CallerParent.btnMediaPause_Click(CallerPausePlayButton, Nothing)
            ' Focus is handed back to the overlay after the toggle.
            fTp.BringToFront()
            fTp.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Moves the trackbar of the VCR Playbar by 2 unit when the user presses the right or left arrow key
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub FormDisplay_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            Case Keys.Right
                ' Values of 99 or 100 are left as they are, so the step never passes 100.
                ' TrackBar.Value throws when set outside Minimum..Maximum.
                If CType(CallerTrackBar, TrackBar).Value <= 98 Then
                    CType(CallerTrackBar, TrackBar).Value += 2
                End If
                ' Setting Value in code does not raise Scroll, so the parent's scroll handler is
                ' called directly. The pause/play handler then runs as if its button were pressed.
                CallerParent.trkMedia_Scroll(CallerTrackBar, Nothing)
                CallerParent.btnMediaPause_Click(CallerPausePlayButton, Nothing)
            Case Keys.Left
                ' Values below 2 are left as they are, so the step never goes below 0.
                If CType(CallerTrackBar, TrackBar).Value >= 2 Then
                    CType(CallerTrackBar, TrackBar).Value -= 2
                End If
                CallerParent.trkMedia_Scroll(CallerTrackBar, Nothing)
                CallerParent.btnMediaPause_Click(CallerPausePlayButton, Nothing)
            Case Keys.F11
                If Not _isfullscreen Then
                    Me.WindowState = FormWindowState.Maximized
                    fTp.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
                    fTp.WindowState = FormWindowState.Maximized
                    ' This increments the same shared counter used for screenshot names, so each
                    ' F11 press skips a capture number.
                    Debug.WriteLine(" F11 pressed " & Threading.Interlocked.Increment(_nextnum))
                Else
                    Me.WindowState = FormWindowState.Normal
                    fTp.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
                    fTp.WindowState = FormWindowState.Normal
                    Debug.WriteLine(" F11 pressed " & Threading.Interlocked.Increment(_nextnum))
                End If
                ' The flag flips once per F11 press and starts False, matching the Normal state.
                _isfullscreen = Not _isfullscreen
                Exit Sub

        End Select

    End Sub


    ''' <summary>
    ''' Sets the transparent form's _frmDisplay
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub FormDisplay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The overlay gets its back-reference only on Load, not in the constructor.
        fTp._frmdisplay = Me
    End Sub


    ''' <summary>
    ''' makes the transparent form visible when the display is made visible
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub FormDisplay_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Do NOT try to show the child form in the child load event! It works in PreviewForm (easy dev testing), but not when called from FormMain (normal dev)
        If fTp IsNot Nothing Then
            ' The overlay shows and hides together with this form.
            fTp.Visible = Me.Visible
        End If
    End Sub


    ''' <summary>
    ''' makes the transparent form active with respect to the player VCR playbar when this form is active
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub FormDisplay_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' a transparent form seems to be required in order to draw directly on the main form
        If fTp IsNot Nothing Then
            ' Activation always forces the overlay visible and in front, even if it was hidden.
            fTp.Visible = True
            fTp.BringToFront()
            fTp.Focus()
        End If
    End Sub

End Class
