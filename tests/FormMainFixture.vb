<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives FormMain as Program.Main does: a new FormMain, shown, listing the clips in its startup
''' folder, with MCI answered by the stand-in in stubs/.
''' </summary>
Public MustInherit Class FormMainFixture
    Implements IDisposable

    Protected ReadOnly form As New FormMain()
    Protected ReadOnly player As New MciPlayer()

    Shared Sub New()
        ' The runner starts a Task.Delay as the run ends. Mono aborts the process when that first
        ' timer is still starting its scheduler thread at exit, so the scheduler starts here.
        Threading.Tasks.Task.Delay(1).Wait()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For cell As Integer = 0 To 3
            player.mciSendString("close " & cell)
        Next
        form.Dispose()
    End Sub

    Protected Function Field(Of T)(ByVal name As String) As T
        Return CType(GetType(FormMain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    Protected Function Find(Of T As Control)(ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Protected Function Log() As String
        Return Find(Of TextBox)("txtCommandLog").Text
    End Function

    ''' <summary>Shows the form and plays each clip of tests/clips with Play Loop, in order.</summary>
    Protected Sub PlayLoop(ByVal ParamArray clips As String())
        form.Show()
        For Each clip As String In clips
            Find(Of ListBox)("listBox1").SelectedItem = Path.Combine("clips", clip)
            Find(Of Button)("btnPlayLoop").PerformClick()
        Next
    End Sub

    Protected Shared Sub Wait(ByVal milliseconds As Integer)
        Dim until As Date = Date.Now.AddMilliseconds(milliseconds)
        While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

End Class
