' Scans a chosen folder tree for MP3 files whose contents have the same MD5 hash, lists every copy
' after the first, and deletes the listed items left checked. On load, BackgroundWorker2 fetches
' remote version text, and only when it finishes does the form enable progress reporting, add the
' list column and enable the button. The button's action depends on section: 0 starts the scan on
' BackgroundWorker1, 1 deletes checked items. The scan fills arrHashHolder, arrSameSongs and
' songCount on the worker thread, and the UI handlers read them for progress and results.
Imports System.IO

Public Class Form1

    ''' <summary>
    ''' Every distinct hash seen so far, including the empty hash of unreadable files. Contains is a
    ''' linear search, so each file costs time in proportion to the hashes already stored.
    ''' </summary>
    Public arrHashHolder As New ArrayList
    ''' <summary>
    ''' Full paths of later copies in scan order, turned into checked list items by CompletedWork.
    ''' </summary>
    Public arrSameSongs As New ArrayList
    ''' <summary>
    ''' Counts every matched file, readable or not, and is sent as the progress value.
    ''' </summary>
    Public songCount As Integer = 0
    Public section As Integer = 0

    Public ReadOnly myVersion As String = "1.0.0"
    ''' <summary>
    ''' Stays Nothing if the download fails; in Visual Basic, Nothing compares equal to "", so the
    ''' update check is skipped.
    ''' </summary>
    Public remVerInfo As String

    Private Sub TextBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox1.MouseUp
        Dim fbd As New FolderBrowserDialog
        fbd.ShowDialog()
        If Not IsNothing(fbd.SelectedPath) Then
            TextBox1.Text = fbd.SelectedPath
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Select Case section
            Case 0
                If TextBox1.Text = "" Then
                    MsgBox("You must select a folder first!")
                    Exit Sub
                End If
                lblStatus.Text = "Listing all music..."
                ' Disabling the button stops a second RunWorkerAsync on a busy worker, which would
                ' throw.
                BackgroundWorker1.RunWorkerAsync(TextBox1.Text)
                Button1.Enabled = False
            Case 1
                ' A copy of the items, so that removing one does not skip the next.
                For Each delItem As ListViewItem In New ArrayList(SongMatches.Items)
                    If delItem.Checked = True Then
                        Try
                            ' The item's Text is the full path set in CompletedWork. The item is
                            ' removed only if the delete succeeds, so a file that failed stays
                            ' listed and checked.
                            File.Delete(delItem.Text)
                            delItem.Remove()
                        Catch ex As Exception
                            MsgBox("Error:" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
                        End Try
                    End If
                Next
        End Select
    End Sub

    Private Sub SearchFile(ByVal SearchDir As DirectoryInfo, ByVal searchFileName As String)
        ' GetFiles here reads only this directory; the recursion below covers subdirectories depth
        ' first.
        Dim files As FileInfo() = SearchDir.GetFiles(searchFileName)
        For Each file As FileInfo In files
            Dim tmpHash As String = getMD5Hash(file.FullName)
            ' The first file seen with a given hash is kept; only later copies go into
            ' arrSameSongs, so the original is never listed for deletion. A file that could not be
            ' read has the empty hash and is never a match.
            If tmpHash <> "" AndAlso arrHashHolder.Contains(tmpHash) Then
                'matches
                arrSameSongs.Add(file.FullName)
            Else
                arrHashHolder.Add(tmpHash)
            End If
            songCount += 1
            ' The count travels in the percentage slot. ReportProgress throws unless
            ' WorkerReportsProgress is True, which is set only once the version check completes.
            BackgroundWorker1.ReportProgress(songCount)
        Next
        ' A directory that cannot be listed throws, which ends the whole scan and reaches
        ' RunWorkerCompleted as e.Error.
        Dim subdirs As DirectoryInfo() = SearchDir.GetDirectories("*")
        For Each subdir As DirectoryInfo In subdirs
            SearchFile(subdir, searchFileName)
        Next
    End Sub

    Public Function getMD5Hash(ByVal inputFile As String) As String
        Try
            Dim ByteSource() As Byte
            Dim ByteHash() As Byte
            Dim I As Integer
            Dim strHash As String
            ByteSource = System.IO.File.ReadAllBytes(inputFile)
            Using MD5 As New Security.Cryptography.MD5CryptoServiceProvider
                ByteHash = MD5.ComputeHash(ByteSource)
            End Using
            strHash = ""
            For I = 0 To ByteHash.Length - 1
                ' "x2" writes two lowercase hex digits per byte, so the 16-byte MD5 becomes a
                ' 32-character string.
                strHash = strHash & ByteHash(I).ToString("x2")
            Next
            Return strHash
        Catch
            ' Any failure, such as a locked or missing file, gives the empty hash, which
            ' SearchFile never treats as a match.
            Return ""
        End Try
    End Function

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Showing and refreshing first paints the status text before the form's loading finishes.
        Me.Show()
        lblStatus.Text = "Checking for new version"
        Button1.Enabled = False
        Me.Refresh()
        BackgroundWorker2.RunWorkerAsync()
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        SearchFile(New DirectoryInfo(e.Argument), "*.mp3")
    End Sub

    Private Sub CompletedWork()
        For Each matchedSong As String In arrSameSongs
            Dim tmpItem As ListViewItem = New ListViewItem(matchedSong)
            tmpItem.Checked = True
            SongMatches.Items.Add(tmpItem)
        Next
        ' From here on, the button deletes instead of scanning.
        section = 1
        Button1.Text = "Delete checked items"
        Button1.Enabled = True
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        If Not IsNothing(e.Error) Then
            ' A scan that failed lists nothing and forgets what it saw, so Begin can start it again.
            MsgBox("Error:" & vbNewLine & e.Error.Message, MsgBoxStyle.Critical)
            arrHashHolder.Clear()
            arrSameSongs.Clear()
            songCount = 0
            Button1.Enabled = True
            Exit Sub
        End If
        CompletedWork()
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ' e.ProgressPercentage is the song count, not a percent. For example, 250 files with 3
        ' copies show "Processed 250 songs. 3 matches."
        lblStatus.Text = "Processed " & e.ProgressPercentage.ToString & " songs. " & arrSameSongs.Count.ToString & " matches."
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If SongMatches.Columns.Count > 0 Then
            SongMatches.Columns(0).Width = SongMatches.Width - 4
        End If
    End Sub

    Private Sub BackgroundWorker2_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Dim webCl As New Net.WebClient
        Try
            remVerInfo = webCl.DownloadString(New Uri("http://updates.example/downloads/duplicate-song-finder-deleter/update.txt"))
        Catch ex As Exception
            'unable to connect; contact not successful.
        End Try
    End Sub

    Private Sub BackgroundWorker2_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        ' A failed download leaves remVerInfo Nothing, which equals "" here, so no dialog is
        ' shown.
        If Not remVerInfo = "" Then
            'online check sucessful
            Dim remVerInfoSplit() As String = remVerInfo.Split("|")
            ' The remote text is expected as "version|link". Any version unlike myVersion, older
            ' or newer, shows the dialog; for example "1.0.1|link" puts "link" into Form2. A text
            ' without "|" holds no link and shows nothing.
            If Not remVerInfoSplit(0) = myVersion AndAlso remVerInfoSplit.Length > 1 Then
                Form2.LinkLabel1.Text = remVerInfoSplit(1)
                Form2.ShowDialog()
            End If
        End If
        lblStatus.Text = "Done. Program ready"
        ' Progress reporting is turned on here, before the button is enabled, so no scan can start
        ' without it.
        BackgroundWorker1.WorkerReportsProgress = True

        Dim musicColumn As New ColumnHeader
        musicColumn.Text = "Songs"
        ' The column is sized once here, and Form1_Resize keeps it matched to the list afterwards.
        musicColumn.Width = SongMatches.Width - 4
        SongMatches.Columns.Add(musicColumn)

        Button1.Enabled = True
    End Sub

End Class
