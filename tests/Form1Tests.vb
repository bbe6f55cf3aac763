Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports DuplicateSongDeleter
Imports Xunit

' Starts the update server's stand-in once for all tests and points http_proxy at it before any
' Form1 is shown, so that Form1's update request stays on this machine.
Public Class UpdateServerFixture
    Implements IDisposable

    ''' <summary>
    ''' A random folder under the temp directory that the server process serves as its document
    ''' root; it is removed in Dispose.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The server maps a request's URL path onto this folder, so a GET for
    ''' /downloads/duplicate-song-finder-deleter/update.txt returns this file.
    ''' </summary>
    Public ReadOnly UpdateFile As String = Path.Combine(Folder, "downloads", "duplicate-song-finder-deleter", "update.txt")
    Private ReadOnly server As Process

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(UpdateFile))
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        ' Binding to port 0 lets the OS pick a free port. The probe is stopped so that the server
        ' process can bind the same port.
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim start As New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateServer.exe"), port, Folder))
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        server = Process.Start(start)
        ' The server prints one line only after its listener has started, so reading that line
        ' waits until requests can be accepted.
        server.StandardOutput.ReadLine()
        ' The variable is set for this whole test process, so every Form1 created later sends its
        ' web requests to the local server.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server loops forever accepting connections, so it has to be killed.
        server.Kill()
        Directory.Delete(Folder, True)
    End Sub

End Class

''' <summary>
''' xUnit builds a new instance for each test and passes it the single shared fixture, so every test
''' starts with a fresh Form1 and songs folder.
''' </summary>
Public Class Form1Tests
    Implements IClassFixture(Of UpdateServerFixture), IDisposable

    Private ReadOnly server As UpdateServerFixture
    ''' <summary>
    ''' Only WriteSong creates this folder, so a test that writes no songs scans a path that does
    ''' not exist.
    ''' </summary>
    Private ReadOnly songs As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' A Windows Forms timer ticks only while this thread pumps messages, either inside a modal
    ''' dialog's own loop or in WaitFor's DoEvents.
    ''' </summary>
    Private ReadOnly closer As New System.Windows.Forms.Timer With {.Interval = 50}
    Private ReadOnly dialogs As New List(Of Form)
    Private form As Form1

    Public Sub New(ByVal fixture As UpdateServerFixture)
        server = fixture
        ' With no update file the server answers 404, so a test gets an update offer only if it
        ' writes one.
        File.Delete(server.UpdateFile)
        ' BackgroundWorker events are posted to the current synchronization context, so this
        ' routes them to the test thread, where DoEvents runs them.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' Every modal dialog (Form2, MsgBox) that opens is recorded and closed.
        AddHandler closer.Tick, Sub()
                                    ' The list is copied first because closing a form removes it
                                    ' from Application.OpenForms while the loop is still running.
                                    For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If Not TypeOf dialog Is Form1 Then
                                            dialogs.Add(dialog)
                                            dialog.Close()
                                        End If
                                    Next
                                End Sub
        closer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        closer.Dispose()
        form.Dispose()
        If Directory.Exists(songs) Then Directory.Delete(songs, True)
    End Sub

    ''' <summary>
    ''' Pumps messages until the condition holds, letting timer ticks and worker callbacks run. It
    ''' fails the test after 20 seconds.
    ''' </summary>
    Private Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Date.Now.AddSeconds(20)
        Do Until condition()
            Assert.True(Date.Now < deadline, "timed out")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Private Sub StartForm1()
        form = New Form1
        form.Show()
        ' This status text is the signal that Form1 has finished starting up, including its update
        ' check.
        WaitFor(Function() form.lblStatus.Text = "Done. Program ready")
    End Sub

    ' The text of a MsgBox that was closed.
    Private Function MessageText(ByVal dialog As Form) As String
        ' Reads the dialog's non-public instance field msgbox_text through reflection.
        Return dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog)
    End Function

    Private Sub WriteSong(ByVal relativePath As String, ByVal content As String)
        Dim fullPath As String = Path.Combine(songs, relativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(fullPath))
        File.WriteAllText(fullPath, content)
    End Sub

    Private Sub Scan()
        form.TextBox1.Text = songs
        form.Button1.PerformClick()
        ' The scan is treated as finished once the button's text changes to the delete caption.
        WaitFor(Function() form.Button1.Text = "Delete checked items")
    End Sub

    <Fact>
    Public Sub StartWithoutAnswerEndsReadyWithSongsColumnAndBeginEnabled()
        StartForm1()
        Assert.Equal("Songs", form.SongMatches.Columns(0).Text)
        Assert.True(form.Button1.Enabled)
        Assert.Empty(dialogs)
    End Sub

    <Theory>
    <InlineData("1.0.1|http://updates.example/new", True)>
    <InlineData("1.0.0|http://updates.example/same", False)>
    <InlineData("1.0.1", False)>
    Public Sub UpdateCheckShowsLinkOnlyForAnotherVersion(ByVal offer As String, ByVal shown As Boolean)
        ' The cases are a version with a link, version 1.0.0 with a link, and a line with no
        ' separator. Only the first case expects Form2.
        File.WriteAllText(server.UpdateFile, offer)
        StartForm1()
        ' Form2 is checked through its default instance, which is the object the closer timer
        ' recorded.
        Assert.Equal(shown, dialogs.Contains(Global.DuplicateSongDeleter.My.Forms.Form2))
        If shown Then Assert.Equal("http://updates.example/new", Global.DuplicateSongDeleter.My.Forms.Form2.LinkLabel1.Text)
        Assert.True(form.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub BeginWithoutFolderShowsMessageAndStartsNoScan()
        StartForm1()
        form.Button1.PerformClick()
        Assert.Equal("You must select a folder first!", MessageText(Assert.Single(dialogs)))
        Assert.False(form.BackgroundWorker1.IsBusy)
        Assert.Equal("Begin", form.Button1.Text)
    End Sub

    <Fact>
    Public Sub ScanListsOnlyLaterCopiesChecked()
        WriteSong("song.mp3", "song")
        WriteSong(Path.Combine("sub", "copy.mp3"), "song")
        WriteSong("other.mp3", "other")
        ' A .txt file with the same content is left out of the count, so the status reports 5
        ' songs.
        WriteSong("song.txt", "song")
        ' Two distinct songs that cannot be read during the scan are no copies of each other.
        WriteSong("locked1.mp3", "locked1")
        WriteSong("locked2.mp3", "locked2")
        StartForm1()
        ' With FileShare.None held open during the scan, the scan cannot read these two files.
        Using locked1 As New FileStream(Path.Combine(songs, "locked1.mp3"), FileMode.Open, FileAccess.Read, FileShare.None),
              locked2 As New FileStream(Path.Combine(songs, "locked2.mp3"), FileMode.Open, FileAccess.Read, FileShare.None)
            Scan()
        End Using
        Assert.Equal("Processed 5 songs. 1 matches.", form.lblStatus.Text)
        Dim row As ListViewItem = Assert.Single(form.SongMatches.Items.Cast(Of ListViewItem))
        Assert.Equal(Path.Combine(songs, "sub", "copy.mp3"), row.Text)
        ' song.mp3 comes first in the scan and stays unlisted. Its later copy is listed and
        ' checked for deletion.
        Assert.True(row.Checked)
    End Sub

    <Fact>
    Public Sub ScanThatFailsShowsErrorAndKeepsBegin()
        ' The chosen folder is gone by the time Begin is pressed.
        StartForm1()
        form.TextBox1.Text = songs
        form.Button1.PerformClick()
        ' The button becomes enabled again once the failed scan has finished.
        WaitFor(Function() form.Button1.Enabled)
        Assert.StartsWith("Error:" & vbNewLine, MessageText(Assert.Single(dialogs)))
        Assert.Equal("Begin", form.Button1.Text)
        Assert.Empty(form.SongMatches.Items)
    End Sub

    <Fact>
    Public Sub DeleteRemovesCheckedFilesAndKeepsUncheckedAndFailedRows()
        ' A folder's files come before its subfolders, so the rows are deleted, failing, unchecked.
        WriteSong("song.mp3", "song")
        WriteSong(Path.Combine("a", "deleted.mp3"), "song")
        WriteSong(Path.Combine("a", "b", "failing.mp3"), "song")
        WriteSong(Path.Combine("a", "b", "c", "unchecked.mp3"), "song")
        StartForm1()
        Scan()
        ' Returns Nothing when no row's path ends with the given name.
        Dim rowOf = Function(name As String) form.SongMatches.Items.Cast(Of ListViewItem).FirstOrDefault(Function(r) r.Text.EndsWith(name & ".mp3"))
        rowOf("unchecked").Checked = False
        Dim failing As String = rowOf("failing").Text
        File.Delete(failing)
        ' Replacing the file with a directory of the same name makes its deletion fail.
        Directory.CreateDirectory(failing)
        form.Button1.PerformClick()
        ' Exactly one error message is expected, so the failure does not stop the remaining rows
        ' from being processed.
        Assert.StartsWith("Error:" & vbNewLine, MessageText(Assert.Single(dialogs)))
        Assert.False(File.Exists(Path.Combine(songs, "a", "deleted.mp3")))
        Assert.Null(rowOf("deleted"))
        Assert.True(File.Exists(rowOf("unchecked").Text))
        Assert.NotNull(rowOf("failing"))
    End Sub

    <Fact>
    Public Sub ResizeKeepsSongsColumnAtListWidth()
        StartForm1()
        form.Width += 200
        ' The first column should fill the list's width, minus 4.
        Assert.Equal(form.SongMatches.Width - 4, form.SongMatches.Columns(0).Width)
    End Sub

End Class
