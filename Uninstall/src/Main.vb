''' <summary>
''' Runs an uninstall from a form: on load it shows the install path, and clicking Uninstall starts
''' a worker thread that performs the steps in a fixed order. Unless TryDelAll is set, the
''' UninstallData list in Key is parsed into file, folder and native-image entries, which then drive
''' unregistering, native image removal and file deletion before the uninstall entry itself is
''' removed. Two checkboxes add removal of settings and a wipe of everything under the install
''' folder. The worker touches the UI only through Invoke, and the progress bar maximum is counted
''' to match the number of PerformStep calls.
''' </summary>
Friend Class Main
    ''' <summary>
    ''' Must be set before the form loads when TryDelAll is false, because Main_Load reads
    ''' InstallLocation and Detect reads UninstallData from it.
    ''' </summary>
    Friend Key As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' Chooses whether the uninstall entry is deleted under LocalMachine or CurrentUser.
    ''' </summary>
    Friend AllUser As Boolean

    ''' <summary>
    ''' When true, Key is never read and the caller must set Path; detection, listed-file deletion
    ''' and entry removal are skipped, and NGEN instead scans the native image folder.
    ''' </summary>
    Friend TryDelAll As Boolean
    Friend Const NewLine = vbCrLf
    ''' <summary>
    ''' Set only in DelFiles, when items stay locked after the Explorer retry; it selects the final
    ''' message.
    ''' </summary>
    Private CantDelete As Boolean

    Friend Path As String

    Private CurDir As String = My.Application.Info.DirectoryPath
    ''' <summary>
    ''' Folder of the running runtime, used to locate RegAsm.exe and Ngen.exe.
    ''' </summary>
    Private NETPath As String = System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory()

    ''' <summary>
    ''' Filled by Detect from the "file=", "dir=" and "ngen=" entries; all three stay empty when
    ''' TryDelAll is true.
    ''' </summary>
    Private Lfile As New List(Of String)
    Private Ldir As New List(Of String)
    Private Lngen As New List(Of String)

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)

        If Not TryDelAll Then
            ' A missing value yields an empty path.
            Path = Key.GetValue("InstallLocation", "")
        End If

        TBpath.Text = Path

    End Sub

    Private Sub ButUninstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButUninstall.Click
        ButUninstall.Enabled = False
        ' One step always covers unregistering and native images, plus one for file deletion
        ' unless TryDelAll, plus one per checked box; with TryDelAll false and both boxes checked,
        ' 1+1+1+1 = 4, matching the four PerformStep calls below.
        Dim i As Integer = 1
        If Not TryDelAll Then i += 1
        If CB1.Checked Then i += 1
        If CB2.Checked Then i += 1

        PB.Maximum = i

        ' Disabling the button first keeps a second click from starting a parallel run.
        Dim th As New Threading.Thread(AddressOf StartUninstall)
        th.Start()
    End Sub


    Private Sub StartUninstall()

        Invoke(Sub() Text = "Uninstalling , please wait ...")

        ' Detect must run before NGEN and DelFiles, which only read the lists it fills.
        If Not TryDelAll Then
            Detect()
        End If

        AddText("UnInstall / UnRegister Assemblies")
        ' Unregistering comes before DelFiles so RegAsm can still load the DLL from the install
        ' folder.
        UnRegister()
        NGEN()

        Invoke(Sub() PB.PerformStep())


        If Not TryDelAll Then
            AddText("Delete Files")
            DelFiles()
            Invoke(Sub() PB.PerformStep())
        End If

        ' Soft Reg
        If Not TryDelAll Then
            Try
                If AllUser Then
                    Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\RegToy")
                Else
                    Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\RegToy")
                End If
            Catch
            End Try
        End If

        If CB2.Checked Then
            AddText("Delete Settings")
            DelSetting()
            Invoke(Sub() PB.PerformStep())
        End If


        If CB1.Checked Then
            AddText("Delete all files in " & Path)
            DelDir()
            Invoke(Sub() PB.PerformStep())
        End If

        Invoke(Sub() Text = "Complete Uninstall")

        ' Leftover files are counted anywhere under Path, so the manual-delete message appears
        ' only when something really remains.
        If CantDelete AndAlso IO.Directory.GetFiles(Path, "*", IO.SearchOption.AllDirectories).Length > 0 Then
            MessageBox.Show("Some files can't not be deleted , you need to delete manually after logoff", "Complete Uninstall", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("Complete Uninstall", "RegToy Uninstall", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        If IO.Directory.Exists(Path) Then
            Try
                Process.Start(Path)
            Catch
            End Try
        End If

        Invoke(Sub() Close())
    End Sub

    Private Sub Detect()

        ' Each entry is "kind=value" split at the first '='; the kind is matched
        ' case-insensitively, so "Dir=C:\A\B" goes to Ldir, while entries without '=' or with an
        ' unknown kind are dropped.
        Dim s() As String = Key.GetValue("UninstallData")

        If s IsNot Nothing Then
            If s.Length = 0 Then Exit Sub

            Dim i As Integer
            Dim value As String
            For Each l As String In s
                i = l.IndexOf("=")
                If i >= 0 Then
                    value = l.Substring(i + 1)
                    Select Case l.Substring(0, i).ToLower
                        Case "file"
                            Lfile.Add(value)
                        Case "dir"
                            Ldir.Add(value)
                        Case "ngen"
                            Lngen.Add(value)
                    End Select
                End If
            Next
            ' Reversing puts later-listed folders first, so the non-recursive deletes in DelFiles
            ' can remove children before parents when the list names parents first.
            Ldir.Reverse()
        End If

    End Sub

    Private Sub UnRegister()
        Dim fil As String = Path & "\RTShellExt.dll"

        If IO.File.Exists(fil) Then
            Try
                Dim exe As String = NETPath & "\RegAsm.exe"

                ' The final True makes Shell wait for RegAsm to exit, so unregistration finishes
                ' before any file is deleted.
                Shell("""" & exe & """ /u """ & fil & """", vbHide, True)
            Catch ex As Exception
                AppendException(ex)
            End Try
        End If
    End Sub

    Private Sub NGEN()
        Dim ngenExe As String = NETPath & "\Ngen.exe"

        If IO.File.Exists(ngenExe) Then
            For Each f As String In Lngen
                Try
                    ' Each call also waits; a failed uninstall of one entry does not stop the
                    ' rest.
                    Shell("""" & ngenExe & """ uninstall """ & f & """", vbHide, True)
                Catch
                End Try
            Next
        End If

        Try
            Dim nativeDir As String = IO.Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.System)) & "\assembly\NativeImages_v2.0.50727_32"

            ' Searches two folder levels below the native image root and deletes only files whose
            ' version info carries the product's company and product names.
            If TryDelAll AndAlso IO.Directory.Exists(nativeDir) Then
                For Each f1 As String In IO.Directory.GetDirectories(nativeDir)
                    For Each f2 As String In IO.Directory.GetDirectories(f1)
                        For Each f3 As String In IO.Directory.GetFiles(f2)
                            Dim v As FileVersionInfo = FileVersionInfo.GetVersionInfo(f3)
                            If v.CompanyName = "Jordan Vale" AndAlso v.ProductName = "RegToy" Then
                                Try
                                    IO.File.Delete(f3)
                                Catch
                                End Try
                            End If
                        Next
                    Next
                Next
            End If
        Catch
        End Try
    End Sub


    Private Sub DelFiles()
        Dim lockF As New List(Of String)
        Dim lockD As New List(Of String)
        Dim hasLocked As Boolean = False
#Region "Delete File"
        ' A failing delete is kept for a retry instead of stopping the loop.
        For Each f As String In Lfile
            If IO.File.Exists(f) Then
                Try
                    IO.File.Delete(f)
                Catch
                    lockF.Add(f)
                    hasLocked = True
                End Try
            End If
        Next
#End Region

#Region "Delete Folder"
        For Each d As String In Ldir
            If IO.Directory.Exists(d) Then
                Try
                    IO.Directory.Delete(d)
                Catch
                    lockD.Add(d)
                    hasLocked = True
                End Try
            End If
        Next
#End Region

        If hasLocked Then
            ' Only a locked RTShellExt.dll leads to the Explorer restart; other locked items stay
            ' without setting CantDelete, and answering No leaves it false too.
            If lockF.Contains(Path & "\RTShellExt.dll") Then
                If MessageBox.Show("RTShellExt.dll file is being used by other program , it can't be deleted now . If you want to try to restart Explorer and delete it , click 'Yes' , else you need to delete manually after logoff", "RegToy Uninstall", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) <> Windows.Forms.DialogResult.Yes Then
                    Exit Sub
                End If

                Try
                    ' Ending every Explorer process releases the shell extension DLL it has
                    ' loaded; the 4 second pause gives its handles time to close before the retry.
                    For Each p As Process In Process.GetProcessesByName("explorer")
                        p.Kill()
                    Next
                Catch ex As Exception
                    CantDelete = True
                    MessageBox.Show(ex.Message, "Error in killing Explorer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try

                Threading.Thread.Sleep(4000)

                For Each f As String In lockF
                    Try
                        IO.File.Delete(f)
                    Catch
                        CantDelete = True
                    End Try
                Next

                For Each d As String In lockD
                    Try
                        IO.Directory.Delete(d)
                    Catch
                        CantDelete = True
                    End Try
                Next

                Threading.Thread.Sleep(1000)

                ' Explorer is started again only if nothing has already relaunched it.
                If Process.GetProcessesByName("explorer").Length = 0 Then Process.Start("explorer.exe")
            End If
        End If
    End Sub

    Private Sub DelSetting()
        ' Each removal has its own Try so a missing key or folder does not skip the others.
        Try
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\JV\RegToy")
        Catch
        End Try

        Try
            IO.Directory.Delete(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Jordan_Vale", True)
        Catch
        End Try

        Try
            IO.Directory.Delete(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\RegToy", True)
        Catch
        End Try
    End Sub

    Private Sub DelDir()
        ' Files are removed before folders, and subfolders before their parents, so that the
        ' non-recursive folder deletes can succeed. Failures are ignored, and the install folder
        ' itself is kept.
        For Each f As String In IO.Directory.GetFiles(Path, "*", IO.SearchOption.AllDirectories)
            Try
                IO.File.Delete(f)
            Catch
            End Try
        Next

        For Each d As String In IO.Directory.GetDirectories(Path, "*", IO.SearchOption.AllDirectories).Reverse()
            Try
                IO.Directory.Delete(d)
            Catch
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Opens whatever path the text box currently holds; a failure is ignored.
    ''' </summary>
    Private Sub Butopen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Butopen.Click
        Try
            Process.Start(TBpath.Text)
        Catch
        End Try
    End Sub


    ' The log box is written on the form's thread: scrolled from the uninstall thread, it can leave
    ' Mono's Windows Forms waiting for an X event that the form's thread has already taken.
    Private Sub AddText(ByVal s As String, Optional ByVal PadLeft As Boolean = False)
        Invoke(Sub()
                   If Not PadLeft Then
                       TB.AppendText(s & NewLine)
                   Else
                       TB.AppendText(New String(" "c, 5) & s & NewLine)
                   End If

                   TB.ScrollToCaret()
               End Sub)
    End Sub
    Private Sub AppendException(ByVal e As Exception)
        ' PadLeft indents the message by five spaces under the step heading that was logged before
        ' it.
        AddText(e.Message, True)
    End Sub


End Class
