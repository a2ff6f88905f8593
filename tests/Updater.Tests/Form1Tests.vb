Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

Public Class Form1Tests
    ''' <summary>
    ''' The updater's program folder, where Aurora.exe and the Updates folder are checked.
    ''' </summary>
    Private Shared ReadOnly ProgramFolder As String = My.Application.Info.DirectoryPath

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system pick an unused port; the listener is stopped at once so the
        ' server can bind that port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>Starts the stand-in update server of stubs/ on 127.0.0.1 and waits until it answers.</summary>
    Private Shared Function StartServer(port As Integer) As Process
        ' The program folder as installed: an Updates folder, and the 1.0.0.0 Aurora.exe that the server places.
        Directory.CreateDirectory(Path.Combine(ProgramFolder, "Updates"))
        File.Delete(Path.Combine(ProgramFolder, "Aurora.exe"))
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test's base folder, one parent at a time, until it finds a folder
        ' holding stubs/updateserver/serve.sh.
        While Not File.Exists(Path.Combine(dir, "stubs", "updateserver", "serve.sh"))
            dir = Path.GetDirectoryName(dir)
        End While
        ' With UseShellExecute False, bash is started directly, with the script path, the port and
        ' the program folder as quoted arguments.
        Dim server = Process.Start(New ProcessStartInfo("bash", String.Format("""{0}"" {1} ""{2}""", Path.Combine(dir, "stubs", "updateserver", "serve.sh"), port, ProgramFolder)) With {.UseShellExecute = False})
        ' Tries to connect up to 100 times, 200 ms apart, which is about 20 seconds before giving
        ' up.
        For i As Integer = 1 To 100
            Try
                ' An accepted connection means the server is listening; the client is disposed on
                ' return.
                Using c As New TcpClient("127.0.0.1", port)
                    Return server
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(200)
            End Try
        Next
        Throw New TimeoutException("the stand-in update server did not start")
    End Function

    Private Shared Function Check(url As String) As Updater.Form1
        ' The URL is placed in the settings before the form is created.
        Updater.My.MySettings.Default("UpdateConfigURL") = url
        Dim form As New Updater.Form1
        form.Show()
        form.btnCancel.PerformClick()
        Dim until As Date = Now.AddSeconds(30)
        ' Pumps messages so the form's work can run on this thread; the loop ends once the form
        ' leaves the download tab, once its status reads "Connecting to update server...", or
        ' after 30 seconds.
        While form.TabControlMain.SelectedTab Is form.TabDownload AndAlso form.lblStatus.Text <> "Connecting to update server..." AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return form
    End Function

    Private Shared Function VersionOf(file As String) As Version
        ' GetAssemblyName reads the version from the file without loading it into the test's
        ' domain.
        Return Reflection.AssemblyName.GetAssemblyName(file).Version
    End Function

    <Fact>
    Public Sub OnlyNewerAssembliesAreDownloadedAndInstalled()
        Dim port As Integer = FreePort()
        Dim server As Process = StartServer(port)
        Try
            Dim url As String = "http://127.0.0.1:" & port & "/UpdateConfig.xml"
            Dim aurora As String = Path.Combine(ProgramFolder, "Aurora.exe")
            Assert.Equal(New Version(1, 0, 0, 0), VersionOf(aurora))

            Dim form = Check(url)
            Assert.Same(form.TabInstall, form.TabControlMain.SelectedTab)
            ' Only Aurora.exe is fetched, as only it is newer on the server.
            Assert.Equal({"Aurora.exe"}, Directory.GetFiles(Path.Combine(ProgramFolder, "Updates")).Select(AddressOf Path.GetFileName))
            Assert.Equal("Downloading updates 1 of 1", form.lblStatus.Text)

            Using driver As New DialogDriver
                form.btnInstall.PerformClick()
                Assert.Contains("Updates successfully installed.", driver.Shown.Single())
            End Using
            ' A successful install closes the form, empties Updates and leaves the installed file
            ' at 2.0.0.0.
            Assert.True(form.IsDisposed)
            Assert.Empty(Directory.GetFiles(Path.Combine(ProgramFolder, "Updates")))
            Assert.Equal(New Version(2, 0, 0, 0), VersionOf(aurora))

            ' A second check against the same server now finds nothing newer.
            form = Check(url)
            Assert.Same(form.TabUptodate, form.TabControlMain.SelectedTab)
            form.btnUptodateClose.PerformClick()
            Assert.True(form.IsDisposed)
        Finally
            ' In Finally, so the bash process never outlives the test, whether it passes or fails.
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub AnUnreachableServerGivesAConnectionError()
        Using driver As New DialogDriver
            ' The freshly freed port has no listener, so the check fails with exactly one error
            ' dialog.
            Dim form = Check("http://127.0.0.1:" & FreePort() & "/UpdateConfig.xml")
            Assert.StartsWith("Connection Error:", driver.Shown.Single())
            form.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Polls every 10 ms while pumping messages, for at most 30 seconds; it returns even when the
    ''' condition is still false, so callers assert it afterwards.
    ''' </summary>
    Private Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(30)
        While Not condition() AndAlso Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    <Fact>
    Public Sub AFailedFileCanBeRetriedAndTheDownloaderStaysBusyUntilTheLastFile()
        Dim previous = SynchronizationContext.Current
        ' Under a Windows Forms context, work posted to the current context runs here during
        ' WaitFor's DoEvents; the previous context is restored in Finally.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "Updates"))
        Dim first As String = Path.Combine(folder, "first.dll"), second As String = Path.Combine(folder, "second.dll"), third As String = Path.Combine(folder, "third.dll")
        ' New Byte(200000) gives 200001 zero bytes. second.dll is not written yet, so the first
        ' pass fails on it.
        File.WriteAllBytes(first, New Byte(200000) {})
        File.WriteAllBytes(third, New Byte(200000) {})
        Dim d As New Updater.Downloader With {.DownloadDirectory = Path.Combine(folder, "Updates")}
        d.FilesToDownload.Add(New Uri(first).AbsoluteUri)
        d.FilesToDownload.Add(New Uri(second).AbsoluteUri)
        d.FilesToDownload.Add(New Uri(third).AbsoluteUri)
        Dim busyOnThird As New List(Of Boolean), completed As Boolean = False
        ' Records IsDownloading at each progress report for the third file, index 2.
        AddHandler d.DownloadProgressChanged, Sub(s, e) If e.FileIndex = 2 Then busyOnThird.Add(d.IsDownloading)
        AddHandler d.DownloadComplete, Sub(s, e) completed = True
        Try
            Using driver As New DialogDriver
                d.StartDownload()
                ' Waits first for the failure dialog, then for the downloader to stop.
                WaitFor(Function() driver.Shown.Count > 0)
                WaitFor(Function() Not d.IsDownloading)
                Assert.False(d.IsDownloading)
            End Using

            ' Creating second.dll lets the retry pass succeed and go on to the third file.
            File.WriteAllBytes(second, New Byte(200000) {})
            d.StartDownload()
            WaitFor(Function() completed)
            Assert.True(completed)
            Assert.NotEmpty(busyOnThird)
            ' Every report on the third file must have seen the downloader busy.
            Assert.DoesNotContain(False, busyOnThird)
            Assert.False(d.IsDownloading)
            Assert.True(File.Exists(Path.Combine(folder, "Updates", "third.dll")))
        Finally
            SynchronizationContext.SetSynchronizationContext(previous)
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
