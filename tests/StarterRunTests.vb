Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Linq

''' <summary>
''' Runs QuescallStarter.exe as a user does, in a process of its own, against the update server's stand-in,
''' and presses its buttons on the screen with xdotool
''' </summary>
Public Class StarterRunTests
    Implements IDisposable

    Private ReadOnly bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' A fresh random folder under the temp folder holds everything a test touches (served files,
    ''' home, tmp, the Quescall folder), and Dispose deletes it whole.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly served As String = Path.Combine(work, "served")
    ''' <summary>
    ''' The starter puts its Quescall folder beside the home folder, and HOME is work/home, so the
    ''' folder lands here.
    ''' </summary>
    Private ReadOnly quescallFolder As String = Path.Combine(work, "Quescall")
    Private ReadOnly servedList As String = Path.Combine(served, "qcDependencies.xml")
    Private ReadOnly localList As String = Path.Combine(quescallFolder, "qcDependencies.xml")
    Private ReadOnly port As Integer
    Private ReadOnly server As Process
    Private starter As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(work, "home", "Desktop"))
        Directory.CreateDirectory(Path.Combine(work, "tmp"))
        Directory.CreateDirectory(served)
        ' The served files are found four folders above the test output folder, so this depends on
        ' that build layout.
        For Each f In Directory.GetFiles(Path.Combine(bin, "..", "..", "..", "..", "stubs", "update"))
            File.Copy(f, Path.Combine(served, Path.GetFileName(f)))
        Next

        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        port = DirectCast(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        server = Process.Start(New ProcessStartInfo("mono", """" + Path.Combine(bin, "UpdateServer.exe") + """ """ + served + """ " + port.ToString()) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' The server writes its "Serving" line only after its listener has started, so reading it
        ' waits until requests can be answered.
        server.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' starter stays Nothing until StartStarter runs, and the process may already have ended.
        If starter IsNot Nothing AndAlso Not starter.HasExited Then starter.Kill()
        server.Kill()
        Directory.Delete(work, True)
    End Sub

    Private Sub StartStarter(ParamArray args As String())
        ' Each argument is quoted so "my file.txt" reaches Quescall as one argument; the working
        ' directory is work, where Mono puts the start menu shortcut.
        Dim info As New ProcessStartInfo("mono", """" + Path.Combine(bin, "QuescallStarter.exe") + """ " + String.Join(" ", args.Select(Function(arg) """" + arg + """"))) With {.UseShellExecute = False, .WorkingDirectory = work}
        ' Points the home folder, and with it the Desktop and the Quescall folder, into work.
        info.EnvironmentVariables("HOME") = Path.Combine(work, "home")
        info.EnvironmentVariables("TMPDIR") = Path.Combine(work, "tmp")
        ' Fixes the locale so the window shows the texts Press searches for, not those of the
        ' machine's language.
        info.EnvironmentVariables("LC_ALL") = "C"
        info.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" + port.ToString() + "/"
        starter = Process.Start(info)
    End Sub

    ''' <summary>presses the control that shows this text, once it is visible</summary>
    Private Sub Press(text As String)
        ' --sync waits for a visible window whose name is exactly the text, then the mouse moves
        ' 5,5 into it and clicks.
        Dim xdotool As Process = Process.Start(New ProcessStartInfo("xdotool", "search --sync --onlyvisible --name ""^" + text + "$"" mousemove --window %1 5 5 click 1") With {.UseShellExecute = False})
        ' Without the kill, the waiting search would outlive a failed test.
        If Not xdotool.WaitForExit(30000) Then
            xdotool.Kill()
            Assert.Fail("nothing shows " + text)
        End If
    End Sub

    Private Sub AssertStarterEnds()
        Assert.True(starter.WaitForExit(30000), "the starter is still open")
    End Sub

    Private Function ArgumentsQuescallGot() As String()
        Dim file As String = Path.Combine(quescallFolder, "arguments.txt")
        ' Polls up to 100 times at 100 ms, about 10 seconds, since Quescall may write after the
        ' starter ends; an empty file may be mid-write, so it waits for content, and Nothing makes
        ' the caller's Assert.Equal fail.
        For i As Integer = 1 To 100
            If IO.File.Exists(file) AndAlso New FileInfo(file).Length > 0 Then Return IO.File.ReadAllLines(file)
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    Private Sub EditServedList(edit As Action(Of XDocument))
        ' The server reads each file from disk per request, so edits made before StartStarter are
        ' what the starter gets.
        Dim list As XDocument = XDocument.Load(servedList)
        edit(list)
        list.Save(servedList)
    End Sub

    Private Function Entries(list As String) As IEnumerable(Of String)
        ' Each entry becomes the joined text of its children, sorted, so two lists compare equal
        ' regardless of entry order.
        Return XDocument.Load(list)...<DependencyInfo>.Select(Function(entry) entry.Value).OrderBy(Function(value) value).ToList()
    End Function

    ''' <summary>the Quescall folder as the last install left it: the served files and list</summary>
    Private Sub InstallServedFiles()
        Directory.CreateDirectory(quescallFolder)
        ' Each file goes from its served alias to its local FileName, and the list follows, so the
        ' starter finds nothing to update.
        For Each entry In XDocument.Load(servedList)...<DependencyInfo>
            File.Copy(Path.Combine(served, entry.<AliasName>.Value), Path.Combine(quescallFolder, entry.<FileName>.Value))
        Next
        File.Copy(servedList, localList)
    End Sub

    <Fact>
    Public Sub UpToDateStartsQuescallWithTheArgumentsAndCloses()
        InstallServedFiles()
        StartStarter("alpha", "my file.txt")
        ' the Update button never shows: the starter goes on by itself
        AssertStarterEnds()
        Assert.Equal({"alpha", "my file.txt"}, ArgumentsQuescallGot())
    End Sub

    <Fact>
    Public Sub OneChangedFileIsTheOnlyOneUpdated()
        InstallServedFiles()
        Dim app As String = Path.Combine(quescallFolder, "quescall.exe")
        Dim installed As New DateTime(2000, 1, 1)
        ' A fixed write time shows whether the starter rewrote quescall.exe, checked after the
        ' run.
        File.SetLastWriteTimeUtc(app, installed)
        File.WriteAllText(Path.Combine(quescallFolder, "readme.txt"), "old")
        ' Only the last entry's version changes, so that entry alone differs; the asserts expect
        ' it to be readme.txt, served as readme-1.0.txt.
        EditServedList(Sub(list) list...<Version>.Last().Value = "1.1")

        StartStarter("alpha")
        Press("Update")
        AssertStarterEnds()

        Assert.Equal(File.ReadAllText(Path.Combine(served, "readme-1.0.txt")), File.ReadAllText(Path.Combine(quescallFolder, "readme.txt")))
        Assert.Equal(installed, File.GetLastWriteTimeUtc(app))
        Assert.Equal(Entries(servedList), Entries(localList))
        Assert.Equal({"alpha"}, ArgumentsQuescallGot())
    End Sub

    <Fact>
    Public Sub FreshInstallDownloadsTheFilesMakesBothShortcutsAndStartsQuescall()
        StartStarter("alpha", "my file.txt")
        ' Checks the start menu box; the desktop box is already checked.
        Press("Add Application shortcut to start menu")
        Press("Install")
        AssertStarterEnds()

        Assert.Equal({"alpha", "my file.txt"}, ArgumentsQuescallGot())
        For Each entry In XDocument.Load(servedList)...<DependencyInfo>
            Assert.Equal(File.ReadAllBytes(Path.Combine(served, entry.<AliasName>.Value)), File.ReadAllBytes(Path.Combine(quescallFolder, entry.<FileName>.Value)))
        Next
        Assert.Equal(Entries(servedList), Entries(localList))
        ' the desktop box is checked from the start; Mono gives the start menu an empty path: the current folder
        Dim app As String = Path.Combine(quescallFolder, "quescall.exe")
        Assert.Equal(app, File.ReadLines(Path.Combine(work, "home", "Desktop", "Quescall.lnk")).First())
        Assert.Equal(app, File.ReadLines(Path.Combine(work, "Quescall.lnk")).First())
    End Sub

    <Fact>
    Public Sub CancelStartsTheInstalledQuescallAndEndsTheStarter()
        ' no local list: an update waits, so the starter would stay open
        Directory.CreateDirectory(quescallFolder)
        ' Only the exe is installed, without the list.
        File.Copy(Path.Combine(served, "quescall-1.0.exe"), Path.Combine(quescallFolder, "quescall.exe"))
        StartStarter("alpha")
        Press("Cancel")
        AssertStarterEnds()
        Assert.Equal({"alpha"}, ArgumentsQuescallGot())
    End Sub

    <Fact>
    Public Sub ServedFileNameOutsideTheQuescallFolderIsRefused()
        ' The last FileName now points one folder up, out of the Quescall folder, where the file
        ' would land as work/escaped.txt.
        EditServedList(Sub(list) list...<FileName>.Last().Value = "../escaped.txt")
        StartStarter()
        Press("Install")
        ' Dismisses the message the starter shows on refusing.
        Press("OK")
        AssertStarterEnds()
        Assert.False(File.Exists(Path.Combine(work, "escaped.txt")))
    End Sub

End Class
