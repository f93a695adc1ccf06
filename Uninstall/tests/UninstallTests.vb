' Windows Forms and the registry are shared by every test here, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class UninstallTests
    Implements IDisposable

    ''' <summary>
    ''' Each test registers its uninstall entry under this key in the current-user or local-machine
    ''' hive, and Dispose removes it from both.
    ''' </summary>
    Const Entry As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\RegToy"
    ''' <summary>
    ''' Every test instance gets a fresh random folder under the temp path, so leftovers from one
    ''' test cannot satisfy another test's assertions.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Log As String = Dir & ".log"
    Private LogBox As String

    Public Sub New()
        Directory.CreateDirectory(Dir)
        ' The tests read this log file back as the list of commands the program launched, one per
        ' line, in launch order.
        Environment.SetEnvironmentVariable("STUBS_LOG", Log)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing False lets cleanup run even when a test never created these keys or the program
        ' already deleted them.
        Registry.CurrentUser.DeleteSubKeyTree(Entry, False)
        Registry.LocalMachine.DeleteSubKeyTree(Entry, False)
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\JV\RegToy", False)
        Directory.Delete(Dir, True)
        File.Delete(Log)
        File.Delete(Dir & ".kept")
    End Sub

    ''' <summary>
    ''' The string array is stored as a multi-string value, one line per item, and the key is
    ''' returned still open so a test can hand it to Main.
    ''' </summary>
    Private Function Register(hive As RegistryKey, ParamArray data() As String) As RegistryKey
        Dim k = hive.CreateSubKey(Entry)
        k.SetValue("InstallLocation", Dir)
        k.SetValue("UninstallData", data)
        Return k
    End Function

    ' Runs the program's start; returns what its window's path box shows, and AllUser.
    Private Function Start() As Tuple(Of String, Boolean)
        Dim shown As Tuple(Of String, Boolean) = Nothing
        ' Idle fires again and again while the message loop runs, so the null check records only
        ' the first Main form seen; closing it ends Run and lets Start return. If no Main form
        ' ever appears, Start returns Nothing.
        Dim idle As EventHandler =
            Sub()
                Dim m = Application.OpenForms.OfType(Of Uninstall.Main).FirstOrDefault()
                If m IsNot Nothing AndAlso shown Is Nothing Then
                    shown = Tuple.Create(m.Controls("TBpath").Text, m.AllUser)
                    m.Close()
                End If
            End Sub
        AddHandler Application.Idle, idle
        Try
            Call New Uninstall.My.MyApplication().Run({})
        Finally
            RemoveHandler Application.Idle, idle
        End Try
        Return shown
    End Function

    ' Shows Main, checks the options, clicks Uninstall, answers each message box and waits until
    ' the window closes. Returns the message boxes' captions; LogBox keeps the log box's text.
    Private Function RunUninstall(f As Uninstall.Main, answer As DialogResult, ParamArray options() As String) As String
        ' seen makes sure each message box is answered and listed only once, even though it stays
        ' in OpenForms for several loop passes.
        Dim seen As New List(Of Form), captions = "", crossThread = False
        ' Any text change made from a thread other than the window's sets crossThread, which fails
        ' the assertion below.
        AddHandler f.TextChanged, Sub() crossThread = crossThread OrElse f.InvokeRequired
        f.Show()
        For Each o In options
            CType(f.Controls(o), CheckBox).Checked = True
        Next
        f.AcceptButton.PerformClick()
        Dim timeout = Date.Now.AddSeconds(60)
        Do Until f.IsDisposed OrElse Date.Now > timeout
            Application.DoEvents()
            ' OpenForms is copied to an array because answering a box closes it and changes the
            ' collection during the loop.
            For Each m As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If m IsNot f AndAlso m.Visible AndAlso Not seen.Contains(m) Then
                    seen.Add(m)
                    captions &= m.Text & "|"
                    ' The log box is read before each answer, so after the loop LogBox holds the
                    ' text shown when the last box appeared.
                    LogBox = f.Controls("TB").Text
                    ' Setting DialogResult on the box's own thread closes the modal box with that
                    ' answer.
                    m.Invoke(Sub() m.DialogResult = answer)
                End If
            Next
            ' The short sleep keeps the polling loop from spinning a core, and the 60-second limit
            ' turns a hang into a failed assertion.
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(f.IsDisposed, "the window did not close")
        Assert.False(crossThread, "the uninstall thread changed the window")
        Return captions
    End Function

    Private Sub Chattr(flag As String, file As String)
        ' chattr +i makes a file immutable, so deleting it fails until -i clears the flag.
        Process.Start("chattr", flag & " " & file).WaitForExit()
    End Sub

    <Fact>
    Public Sub StartOpensOnTheRegisteredFolder()
        ' The three calls show the lookup order. With no entry, the path box shows the program's
        ' own folder and AllUser is False. A local-machine entry gives Dir and True. Once a
        ' current-user entry also exists, it wins and gives Dir and False.
        Assert.Equal(Tuple.Create(Path.GetDirectoryName(GetType(Uninstall.Main).Assembly.Location), False), Start())
        Register(Registry.LocalMachine)
        Assert.Equal(Tuple.Create(Dir, True), Start())
        Register(Registry.CurrentUser)
        Assert.Equal(Tuple.Create(Dir, False), Start())
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub UninstallRemovesWhatTheEntryLists(allUser As Boolean)
        Dim hive = If(allUser, Registry.LocalMachine, Registry.CurrentUser)
        Dim listed = Path.Combine(Dir, "a=b.txt"), kept = Path.Combine(Dir, "kept.txt"), dll = Dir & "\RTShellExt.dll"
        Dim parent = Path.Combine(Dir, "p"), child = Path.Combine(parent, "c")
        Directory.CreateDirectory(child)
        For Each name In {listed, kept, dll}
            File.WriteAllText(name, "")
        Next
        ' The prefixes differ in case and are all expected to work. The bare path and the Reg=
        ' line must leave kept.txt in place.
        Dim f As New Uninstall.Main With {.AllUser = allUser, .Key = Register(hive,
            "FILE=" & listed, "file=" & dll, "Dir=" & parent, "dIR=" & child, kept, "Reg=" & kept,
            "Ngen=RegToyCs, Version=1.0.0.0", "NGEN=RTShellExt")}

        Assert.Equal("RegToy Uninstall|", RunUninstall(f, DialogResult.OK))

        Assert.False(File.Exists(listed) OrElse File.Exists(dll) OrElse Directory.Exists(parent))
        Assert.True(File.Exists(kept))
        ' Only the DLL gives a RegAsm line, and each Ngen value gives one uninstall line in listed
        ' order. a=b.txt, though listed, adds no line.
        Assert.Equal({"RegAsm.exe /u " & dll, "Ngen.exe uninstall RegToyCs, Version=1.0.0.0", "Ngen.exe uninstall RTShellExt"},
                     File.ReadAllLines(Log))
        Assert.Null(hive.OpenSubKey(Entry))
        Assert.Contains("UnInstall / UnRegister Assemblies", LogBox)
        Assert.Contains("Delete Files", LogBox)
    End Sub

    <Fact>
    Public Sub UninstallWithNothingRegisteredEmptiesTheFolderAndSettings()
        Dim other = Dir & ".kept", data = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        File.WriteAllText(other, "")
        Register(Registry.CurrentUser, "File=" & other)
        Directory.CreateDirectory(Path.Combine(Dir, "a", "b"))
        File.WriteAllText(Path.Combine(Dir, "a", "b", "f.txt"), "")
        File.WriteAllText(Path.Combine(Dir, "top.txt"), "")
        Registry.CurrentUser.CreateSubKey("SOFTWARE\JV\RegToy").Close()
        For Each name In {"Jordan_Vale", "RegToy"}
            Directory.CreateDirectory(Path.Combine(data, name, "cache"))
        Next

        ' No Key is passed, so the File= entry is never read. That is why the outside file and the
        ' entry itself survive while Dir is emptied.
        RunUninstall(New Uninstall.Main With {.TryDelAll = True, .Path = Dir}, DialogResult.OK, "CB1", "CB2")

        Assert.Empty(Directory.GetFileSystemEntries(Dir))
        Assert.True(File.Exists(other))
        Assert.NotNull(Registry.CurrentUser.OpenSubKey(Entry))
        Assert.Null(Registry.CurrentUser.OpenSubKey("SOFTWARE\JV\RegToy"))
        Assert.False(Directory.Exists(Path.Combine(data, "Jordan_Vale")) OrElse Directory.Exists(Path.Combine(data, "RegToy")))
    End Sub

    ' The leftover message is the one box whose caption is "Complete Uninstall".
    <Theory, InlineData(DialogResult.No, "RegToy Uninstall|RegToy Uninstall|"), InlineData(DialogResult.Yes, "RegToy Uninstall|Complete Uninstall|")>
    Public Sub LockedShellExtensionAsksToRestartExplorer(answer As DialogResult, captions As String)
        Dim dll = Path.Combine(Dir, "RTShellExt.dll")
        File.WriteAllText(dll, "")
        ' The immutable flag makes deleting the DLL fail, and Finally clears the flag so Dispose
        ' can delete the folder.
        Chattr("+i", dll)
        Try
            Assert.Equal(captions, RunUninstall(New Uninstall.Main With {.Key = Register(Registry.CurrentUser, "File=" & Dir & "\RTShellExt.dll")}, answer))
            Assert.True(File.Exists(dll))
            ' explorer.exe appears in the log only when the second box is answered Yes.
            Assert.Equal(answer = DialogResult.Yes, File.ReadAllText(Log).Contains("explorer.exe"))
        Finally
            Chattr("-i", dll)
        End Try
    End Sub
End Class
