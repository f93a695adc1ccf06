Namespace My

    Partial Friend Class MyApplication

        ' Main opens on the uninstall entry that StartUninstall removes: CurrentUser first, else
        ' LocalMachine (AllUser). With neither, everything in the program's own folder is offered.
        Protected Overrides Sub OnCreateMainForm()
            Const Entry As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\RegToy"
            Dim f As New Global.Uninstall.Main

            f.Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Entry)
            If f.Key Is Nothing Then
                f.Key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Entry)
                f.AllUser = f.Key IsNot Nothing
            End If

            If f.Key Is Nothing Then
                f.TryDelAll = True
                f.Path = Info.DirectoryPath
            End If

            Me.MainForm = f
        End Sub
    End Class
End Namespace
