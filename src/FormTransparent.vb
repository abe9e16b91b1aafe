''' <summary>
''' Keeps a companion FormDisplay window attached to this form's client area, and paints status
''' text, a subtitle and a logo over it. On its first Activated event the form sizes and places
''' itself around the display form. After that, moving or resizing this form moves or resizes the
''' display form to match the client area measured by ScreenCapture.GetClientRect. Keyboard,
''' mouse-up and closing events are passed on to the display form. The geometry handlers do nothing
''' until the first activation has finished.
''' </summary>
Public Class FormTransparent

    '### Properties ###
    Public statusText As String = ""
    ''' <summary>
    ''' Drawn centred in a 40-pixel band that starts 50 pixels above the client bottom; an empty
    ''' string skips it.
    ''' </summary>
    Public subtitleText As String = ""

    '### Members
    Public _frmdisplay As FormDisplay = Nothing
    ''' <summary>
    ''' Set once, at the end of the first Activated that has a display form, and never cleared.
    ''' Until then LocationChanged and Resize ignore geometry changes.
    ''' </summary>
    Private isFirstActivated As Boolean = False 'bizarre multiple Activation

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FormTransparent_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        '(no clear. Just paint. Seems to make a '.trail' (double buffered ?)

        Dim g As Graphics = e.Graphics
        ' Covers the whole form with one near-white colour on each paint, over whatever the last
        ' paint left, before the text and logo are drawn.
        Using brush As New SolidBrush(Color.FromArgb(255, 255, 254))
            g.FillRectangle(brush, New Rectangle(0, 0, Width, Height))
        End Using

        ' X and Y give the client area's offset from the outer window corner. Only Width and
        ' Height are used here, to place the text bands.
        Dim rect As Rectangle = ScreenCapture.GetClientRect(Me.Handle)

        '### Status
        if statusText <> "" then 
            Using s As New StringFormat(), textFont As New Font("Courier", 10)
                s.LineAlignment = StringAlignment.Center
                s.Alignment = StringAlignment.Far
                e.Graphics.DrawString(Me.statusText, textFont, Brushes.Yellow, New RectangleF(0, 0, rect.Width, 20), s)
            End Using
        End If

        '### Subtile
        if subtitleText <> "" then
            Using s2 As New StringFormat(), textFont As New Font("Courier", 10)
                s2.LineAlignment = StringAlignment.Center
                s2.Alignment = StringAlignment.Center
                e.Graphics.DrawString(Me.subtitleText, textFont, Brushes.Yellow, New RectangleF(0, rect.Height - 50, rect.Width, 40), s2)
            End Using
        End If

        '### Logo
        If logo IsNot Nothing Then
            ' The source and destination rectangles are equal, so the logo is drawn unscaled at
            ' the top-left corner. It stays Nothing until Load runs.
            g.DrawImage(logo, New Rectangle(0, 0, logo.Width, logo.Height), New Rectangle(0, 0, logo.Width, logo.Height), GraphicsUnit.Pixel)
        End If

    End Sub

    '### Transparent form extends FormDisplay rect !
    Private Sub FormTransparent_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

        if Not isFirstActivated then Exit Sub

        Dim rect As Rectangle = ScreenCapture.GetClientRect(Me.Handle)
        If _frmdisplay IsNot Nothing Then
            ' Puts the display form's corner on this form's client origin. A form at (100,200)
            ' with client offset (8,31) moves the display to (108,231).
            _frmdisplay.Location = New Point(Me.Left + rect.Left, Me.Top + rect.Top) 'gee
        End If
    End Sub

    Private _nextnum As Integer = 0

    '### Transparent form extends FormDisplay rect !
    Private Sub FormTransparent_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        if Not isFirstActivated then Exit Sub

        If _frmdisplay IsNot Nothing Then

            System.Diagnostics.Debug.WriteLine("fTp resize " & System.Threading.Interlocked.Increment(_nextnum))

            Dim rect As Rectangle = ScreenCapture.GetClientRect(Me.Handle)

            ' Makes the display match the client size and repaints it at once.
            _frmdisplay.Size = New Size(rect.Width, rect.Height) 'gee
            _frmdisplay.Refresh()

        End If
    End Sub

    '### TESTIBG
    Private Sub FormTransparent_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Keys typed while this form has focus are handled by the display form's own handlers.
        _frmdisplay.FormDisplay_KeyPress(sender, e)
    End Sub

    Private Sub FormTransparent_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        _frmdisplay.FormDisplay_KeyUp(sender, e)
    End Sub

    Private Sub FormTransparent_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        _frmdisplay.FormDisplay_FormClosing(sender, e)
    End Sub

    Private Sub FormTransparent_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible Then
            ' Raised whenever it becomes visible, so it is not left behind other windows.
            Me.BringToFront()
        End If


    End Sub

    Private Sub FormTransparent_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        If _frmdisplay Is Nothing Then
            Exit Sub
        End If

        'On re-active (!)
        Me.Text = _frmdisplay.Text
        ' The display is raised first and this form after it, so on each activation this form ends
        ' up stacked above the display.
        _frmdisplay.BringToFront()
        Me.BringToFront()

        if isFirstActivated then
            Exit Sub
        end if


        ' The inverse of LocationChanged. With the display at (300,200), size 400x300 and offset
        ' (8,31), this form gets Top 169, Left 292, Width 416 and Height 339, with the side border
        ' reused as the bottom border. These assignments raise LocationChanged and Resize, which
        ' still exit because the flag is set only afterwards.
        Dim rect As Rectangle = ScreenCapture.GetClientRect(Me.Handle)
        Me.Top = _frmdisplay.Top - rect.Top 'gee
        Me.Left = _frmdisplay.Left - rect.Left 'gee
        Me.Width = _frmdisplay.Width + rect.Left * 2
        Me.Height = rect.Top + _frmdisplay.Height + rect.Left 'asymmetical 

        'FIX 2 times ------------------------------------------
        if Me.Width <= 132 then
            ' If the form width came out at 132 or less, the display width becomes 132 minus both
            ' side borders, for example 116 with an 8-pixel border. The display is then repainted.
            _frmdisplay.Width = 132 - rect.Left * 2 '!!! second time
            _frmdisplay.Refresh()                   '(button "eco"s)
        end if 
        '-------------------------------------------------------

        isFirstActivated = True

    End Sub

    Private Sub FormTransparent_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Loaded once here, so the logo only appears in paints after Load.
        logo = My.Resources.badge_codeproject_pent_small
    End Sub

    Private logo As Image

    'trailer behind
    Private Sub FormTransparent_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        'this form is exactly either below the client window, so mouse events belong there
        _frmdisplay.FormDisplay_MouseUp(sender, e)
    End Sub


End Class
