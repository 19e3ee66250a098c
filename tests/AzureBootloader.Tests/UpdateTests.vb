Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' Runs the built program as its own process under Xvfb, since the update ends in StartServiceTool, whose End closes the process.
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' _install becomes the program's working directory; the web server serves _root/server, the
    ''' parent of release.
    ''' </summary>
    Private ReadOnly _root As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
    Private ReadOnly _install As String = Directory.CreateDirectory(Path.Combine(_root, "install")).FullName
    Private ReadOnly _release As String = Directory.CreateDirectory(Path.Combine(_root, "server", "release")).FullName
    Private ReadOnly _server As Process
    ''' <summary>
    ''' A free loopback port, which the web server below binds to.
    ''' </summary>
    Private ReadOnly _webOrg As String = UnusedAddress()

    Public Sub New()
        Dim entries As String = ""
        ' Each entry is name|Lokatie|Informatie, and all are dated 2099, newer than any local
        ' file; Ontbreekt.txt is listed but never written to release, Weg.txt is marked delete and
        ' Buiten.txt has '..' as location.
        For Each entry In {"Ontbreekt.txt|\|", "Nieuw.txt|\|", "Sub.txt|Map|", "Oud.txt|\|", "Weg.txt|\|delete", "Buiten.txt|..|", "ID_Servicetool.exe|\|"}
            Dim parts As String() = entry.Split("|"c)
            entries &= String.Format("<Files><Id>1</Id><Naam>{0}</Naam><Lokatie>{1}</Lokatie><Datum>1/1/2099 00:00:00</Datum><Informatie>{2}</Informatie></Files>", parts(0), parts(1), parts(2))
        Next
        File.WriteAllText(Path.Combine(_release, "Info.xml"), "<Release><VolgNummer>2</VolgNummer>" & entries & "</Release>")
        Directory.CreateDirectory(Path.Combine(_release, "Map"))
        For Each name In {"Nieuw.txt", "Map\Sub.txt", "Oud.txt", "Weg.txt", "..\Buiten.txt"}
            ' Backslashes become slashes for Linux, so ..\Buiten.txt lands in the server folder
            ' beside release.
            File.WriteAllText(Path.Combine(_release, name.Replace("\", "/")), "nieuw")
        Next
        File.Copy(ServiceTool, Path.Combine(_release, "ID_Servicetool.exe"))
        Dim port As String = New Uri(_webOrg).Port.ToString()
        _server = Process.Start(New ProcessStartInfo("python3", "-m http.server --bind 127.0.0.1 " & port & " --directory " & Path.Combine(_root, "server")) With {.UseShellExecute = False, .RedirectStandardError = True})
        ' Polls up to 50 times at 100 ms, about 5 seconds, until a TCP connect succeeds; if none
        ' does, setup goes on and the tests fail later.
        For i As Integer = 1 To 50
            Try
                Using New TcpClient("127.0.0.1", CInt(port))
                End Using
                Exit For
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Kill()
    End Sub

    Private Shared ReadOnly Property ServiceTool As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ID_Servicetool.exe")
        End Get
    End Property

    Public Shared Function UnusedAddress() As String
        ' Port 0 lets the system pick a free port; the listener stops at once so the port is free
        ' again for the next binder.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return String.Format("http://127.0.0.1:{0}/", port)
    End Function

    ' Starts the program in the install folder with HOME at installedIn (where the folder dialog's Personal leads), clicks
    ' the given points of its windows in turn, waits for it to end and returns the service tool stand-in's log in installedIn.
    Private Function Run(webOrg As String, installedIn As String, ParamArray clicks() As String) As String
        Dim info As New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AzureBootloader.exe")) With {.UseShellExecute = False, .WorkingDirectory = _install}
        info.EnvironmentVariables("WEBORG") = webOrg
        ' Mono then lets backslash and mixed-case paths resolve on Linux.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("HOME") = installedIn
        Using program As Process = Process.Start(info)
            For Each click In clicks
                Dim parts As String() = click.Split("|"c)
                ' Waits until a visible window has exactly this title, moves the mouse to the
                ' given point within it and clicks; the pause lets the form react before the next
                ' click.
                Process.Start(New ProcessStartInfo("xdotool", String.Format("search --sync --onlyvisible --name ""^{0}$"" mousemove --window %1 {1} click 1", parts(0), parts(1))) With {.UseShellExecute = False}).WaitForExit()
                Thread.Sleep(500)
            Next
            ' A hung program is killed after 60 seconds, so the test fails instead of hanging.
            Dim ended As Boolean = program.WaitForExit(60000)
            If Not ended Then program.Kill()
            Assert.True(ended, "the program did not end")
        End Using
        Dim log As String = Path.Combine(installedIn, "ID_Servicetool.log")
        ' The log may appear only after the program ends, so this waits up to 10 seconds, then 500
        ' ms more so the write can finish; with no log, ReadAllText throws.
        For i As Integer = 1 To 100
            If File.Exists(log) Then Exit For
            Thread.Sleep(100)
        Next
        Thread.Sleep(500)
        Return File.ReadAllText(log)
    End Function

    ''' <summary>
    ''' Window title and click point of the start button, in the title|x y form that Run splits.
    ''' </summary>
    Private Const StartInstall As String = "AzureBootloader|60 20"

    <Fact>
    Public Sub StartInstallFetchesWhatIsMissingOrNewerAndStartsTheServiceToolWithShortcut()
        ' An older local Oud.txt is expected to be kept as OLD_Oud.txt and replaced.
        File.WriteAllText(Path.Combine(_install, "Oud.txt"), "oud")
        Assert.Equal("ID_Servicetool.exe /sct", Run(_webOrg, _install, StartInstall))
        Assert.Equal("nieuw", File.ReadAllText(Path.Combine(_install, "Nieuw.txt")))
        Assert.Equal("nieuw", File.ReadAllText(Path.Combine(_install, "Map", "Sub.txt")))
        Assert.Equal("nieuw", File.ReadAllText(Path.Combine(_install, "Oud.txt")))
        Assert.Equal("oud", File.ReadAllText(Path.Combine(_install, "OLD_Oud.txt")))
        Assert.False(File.Exists(Path.Combine(_install, "Weg.txt")))
        ' Buiten.txt, placed with '..', must not end up outside the install folder.
        Assert.False(File.Exists(Path.Combine(_root, "Buiten.txt")))
    End Sub

    <Fact>
    Public Sub UncheckedShortcutStartsTheServiceToolWithoutArguments()
        ' The first click, at 340 22, clears the shortcut checkbox, so the tool gets no arguments.
        Assert.Equal("", Run(_webOrg, _install, "AzureBootloader|340 22", StartInstall))
    End Sub

    <Fact>
    Public Sub SelectedLocationReceivesTheFiles()
        Dim home As String = Directory.CreateDirectory(Path.Combine(_root, "home")).FullName
        ' Opens the folder dialog, which starts from HOME, clicks two points in it to choose the
        ' home folder, then starts the install.
        Run(_webOrg, home, "AzureBootloader|188 20", "Browse For Folder|100 87", "Browse For Folder|175 296", StartInstall)
        Assert.True(File.Exists(Path.Combine(home, "Nieuw.txt")))
        Assert.False(File.Exists(Path.Combine(_install, "Nieuw.txt")))
    End Sub

    <Fact>
    Public Sub WithoutServerTheInstalledServiceToolIsStillStartedAndNothingFetched()
        File.Copy(ServiceTool, Path.Combine(_install, "ID_Servicetool.exe"))
        Assert.Equal("ID_Servicetool.exe /sct", Run(UnusedAddress(), _install, StartInstall))
        ' The install folder then holds only the tool and its log, so nothing was fetched.
        Assert.Equal(2, Directory.GetFileSystemEntries(_install).Length)
    End Sub
End Class
