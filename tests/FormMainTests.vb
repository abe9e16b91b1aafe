<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives FormMain as Program.Main does: a new FormMain, shown, with its startup folder holding the
''' media files.
''' </summary>
Public Class FormMainTests

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub Start_ListsMediaFilesRelativeToStartupFolder()
        Dim root As String = Application.StartupPath
        Dim subFolder As String = Path.Combine(root, "listed")
        Directory.CreateDirectory(subFolder)
        Dim made As String() = {Path.Combine(root, "top.avi"), Path.Combine(subFolder, "deep.gif"), _
            Path.Combine(subFolder, "notes.txt"), Path.Combine(root, "loud.MP4")}
        For Each name As String In made
            File.WriteAllText(name, "")
        Next
        Try
            Using form As New FormMain()
                form.Show()
                Dim items = Find(Of ListBox)(form, "listBox1").Items.Cast(Of String)().ToList()
                Assert.Contains("top.avi", items)
                Assert.Contains(Path.Combine("listed", "deep.gif"), items)
                Assert.DoesNotContain(Path.Combine("listed", "notes.txt"), items)
                Assert.DoesNotContain("loud.MP4", items)
            End Using
        Finally
            Directory.Delete(subFolder, True)
            File.Delete(made(0))
            File.Delete(made(3))
        End Try
    End Sub

End Class
