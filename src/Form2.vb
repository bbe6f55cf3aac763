Public Class Form2

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            Process.Start(LinkLabel1.Text)
        Catch ex As System.ComponentModel.Win32Exception
            ' Mono on Linux does not hand a link to the desktop's opener; xdg-open is that opener.
            Process.Start("xdg-open", LinkLabel1.Text)
        End Try
    End Sub

End Class
