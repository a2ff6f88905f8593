Option Strict On

Imports System.Windows.Forms
Imports System.Collections.Specialized
Imports System.Xml
Imports System.Net
Imports System.Net.Cache
Imports System.IO

''' <summary>
''' Holds three parallel collections in which index i of the names, versions and URLs always
''' describes the same update file.
''' </summary>
Public Class Form1
    Private _names As StringCollection
    Private _versions As StringCollection
    Private _URLs As StringCollection
    ''' <summary>
    ''' Fixed count of files when downloading starts, used as the denominator in the progress label.
    ''' </summary>
    Private _totalDownloads As Integer
    ''' <summary>
    ''' Temporary domain that loads local assemblies only to read their versions, so they can be
    ''' unloaded afterwards.
    ''' </summary>
    Private _appTmp As AppDomain
    Private _versionFinder As RemoteVersionFinder

#Region "Initialisation"

    Private WithEvents _downloader As Downloader

    ''' <summary>
    ''' Shows a tray balloon for ten seconds; making the icon visible first is needed for the tip to
    ''' appear.
    ''' </summary>
    Private Sub ShowBaloonTip()
        With NotifyIcon1
            .BalloonTipTitle = "Updates are ready to be installed"
            .BalloonTipText = "New updates are downloaded and ready to be installed. We recomend that you update to ensure optimum performance."
            .Visible = True
            .ShowBalloonTip(10000)
        End With
    End Sub

    ''' <summary>
    ''' Fetches the update list, removes entries that are already current locally, then starts
    ''' downloading the rest. On a connection or XML load failure it shows a message and returns
    ''' before the collections are rebuilt.
    ''' </summary>
    Private Sub CheckForUpdates()
        pgMain.Style = ProgressBarStyle.Marquee
        pgMain.Refresh()
        lblStatus.Text = "Connecting to update server..."

        Dim xmlUpdateReader As New XmlDocument
        ' With no resolver, external DTDs and entities referenced by the update XML are not
        ' fetched.
        xmlUpdateReader.XmlResolver = Nothing
        Dim request As WebRequest = WebRequest.Create(My.Settings.UpdateConfigURL)
        ' Reload skips any cached copy, so each check reads the current list from the server.
        Dim policy As New RequestCachePolicy(RequestCacheLevel.Reload)

        request.CachePolicy = policy
        Dim response As WebResponse
        Dim xmlStream As Stream
        Dim nameNodes As XmlNodeList
        Dim versionNodes As XmlNodeList
        Dim urlNodes As XmlNodeList
        Dim i As Integer

        Try
            response = request.GetResponse
            xmlStream = response.GetResponseStream
            xmlUpdateReader.Load(xmlStream)
            xmlStream.Close()
        Catch ex As Exception
            MessageBox.Show("An Error occured while connection to main server. Please try again later", "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        ' Rebuilt on each check so a repeated check does not keep entries from an earlier run.
        _names = New StringCollection
        _versions = New StringCollection
        _URLs = New StringCollection

        nameNodes = xmlUpdateReader.GetElementsByTagName("Name")
        versionNodes = xmlUpdateReader.GetElementsByTagName("Version")
        urlNodes = xmlUpdateReader.GetElementsByTagName("URL")

        ' Pairs elements by position, so the document must hold at least as many Version and URL
        ' elements as Name elements, or indexing past the end throws.
        For i = 0 To nameNodes.Count - 1
            _names.Add(nameNodes(i).InnerText)
            _versions.Add(versionNodes(i).InnerText)
            _URLs.Add(urlNodes(i).InnerText)
        Next

        lblStatus.Text = "Checking for updates..."

        ' The last argument turns on shadow copying, so the files are copied before they are
        ' loaded and the originals stay unlocked for replacement.
        _appTmp = AppDomain.CreateDomain("tmp", Nothing, My.Application.Info.DirectoryPath(), My.Application.Info.DirectoryPath(), True)
        ' The finder runs inside the temporary domain, and calls to it cross the domain boundary.
        _versionFinder = CType(_appTmp.CreateInstanceFromAndUnwrap(My.Application.Info.AssemblyName + ".exe", GetType(RemoteVersionFinder).FullName), RemoteVersionFinder)
        CheckCurrentVersion(My.Application.Info.DirectoryPath)
        ' Already-downloaded files in the Updates folder are checked too, so a file that is
        ' current there is not downloaded again.
        CheckCurrentVersion(My.Application.Info.DirectoryPath & "\Updates")
        ' The finder lives in this domain, so it must not be called after the unload.
        AppDomain.Unload(_appTmp)

        DownloadUpdates()
    End Sub
#End Region

#Region "Download/Install"

    ''' <summary>
    ''' Drops any listed update whose local assembly already has the same or a newer version.
    ''' Non-assembly files with a listed name are always kept for download.
    ''' </summary>
    Private Sub CheckCurrentVersion(ByVal directoryPath As String)
        Dim info As FileInfo
        Dim filePath As String

        For Each filePath In Directory.GetFiles(directoryPath)
            info = New FileInfo(filePath)
            If _names.Contains(info.Name) Then
                'Assemblies need to be loaded in a new appdomain and specially versioned
                If (info.Extension.ToLower() = ".exe" OrElse info.Extension.ToLower() = ".dll") Then
                    If (Not IsNewAssembly(filePath, GetVersion(info.Name))) Then
                        RemoveUpdate(info.Name)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' With nothing left to fetch, it switches to the up-to-date tab and creates no downloader.
    ''' </summary>
    Private Sub DownloadUpdates()
        If _names.Count = 0 Then
            TabControlMain.SelectedTab = TabUptodate
            Exit Sub
        End If

        _downloader = New Downloader()
        _totalDownloads = _URLs.Count
        pgMain.Style = ProgressBarStyle.Blocks

        With _downloader
            .DownloadDirectory = My.Application.Info.DirectoryPath() + "\Updates"
            ' Passes the same collection object, so the downloader receives the list after the
            ' current-version filtering.
            .FilesToDownload = _URLs
            .StartDownload()
        End With
    End Sub

    Private Function IsNewAssembly(ByVal filename As String, ByVal newVersion As String) As Boolean
        Dim newVersionInfo = New Version(newVersion)

        If _versionFinder.FindVersion(filename) < newVersionInfo Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Collection Functions"

    ''' <summary>
    ''' Ordinal linear search that returns the first match, or -1 when the name is absent.
    ''' </summary>
    Private Function GetNameIndex(ByVal name As String) As Integer
        Dim i As Integer
        For i = 0 To _names.Count - 1
            If _names(i) = name Then
                Return i
            End If
        Next
        Return -1
    End Function

    Private Function GetVersion(ByVal name As String) As String
        Return _versions(GetNameIndex(name))
    End Function

    ''' <summary>
    ''' Removes the same index from all three collections to keep them aligned. The caller has
    ''' already checked Contains, so the index is never -1 here.
    ''' </summary>
    Private Sub RemoveUpdate(ByVal name As String)
        Dim nameIndex As Integer

        nameIndex = GetNameIndex(name)
        _names.RemoveAt(nameIndex)
        _versions.RemoveAt(nameIndex)
        _URLs.RemoveAt(nameIndex)
    End Sub

#End Region

#Region "Control Events"

    Private Sub btnHide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHide.Click
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        CheckForUpdates()
    End Sub

    ''' <summary>
    ''' Writes an ASCII batch file into Updates that moves each remaining update up one folder and
    ''' then deletes itself.
    ''' </summary>
    Private Sub CreateUpdater()
        Dim updateString As String = ""
        Dim fileName As String

        For Each fileName In _names
            ' Example: the name "A.dll" produces the line "MOVE A.dll ../".
            updateString += "MOVE " + fileName + " ../" + vbCrLf
        Next
        updateString += "del Update.bat"

        My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath + "\Updates\Update.bat", updateString, False, New System.Text.ASCIIEncoding())
    End Sub

    Private Sub _downloader_DownloadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles _downloader.DownloadComplete
        TabControlMain.SelectedTab = TabInstall
        ' This only warns the user; the installation itself is blocked in the install button
        ' handler.
        If AuroraIsRunning() Then
            MsgBox("Close aurora to continue")
        End If
        ShowBaloonTip()
    End Sub

    Private Sub _downloader_DownloadProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressEventArgs) Handles _downloader.DownloadProgressChanged
        pgMain.Value = e.ProgressPercentage
        ' FileIndex is zero-based, so index 0 of 3 files displays as "1 of 3".
        lblStatus.Text = String.Format("Downloading updates {0} of {1}", e.FileIndex + 1, _totalDownloads)
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Me.Show()
    End Sub

    ''' <summary>
    ''' Matches on the full executable path, so a copy of the process running from another folder
    ''' does not count.
    ''' </summary>
    Private Function AuroraIsRunning() As Boolean
        Dim aurorap() As Process
        Dim app As Process
        aurorap = System.Diagnostics.Process.GetProcessesByName("aurora")
        For Each app In aurorap
            If app.MainModule.FileName = My.Application.Info.DirectoryPath + "\Aurora.exe" Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Height = 132
    End Sub

    Private Sub btnInstall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInstall.Click
        If AuroraIsRunning() Then
            MessageBox.Show("Please close Aurora 2008 before installing updates.", "Updates", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim filePath As String

        ' Copies with overwrite and then deletes each file, which moves everything from Updates
        ' into the application folder.
        For Each filePath In Directory.GetFiles(My.Application.Info.DirectoryPath + "\Updates")
            File.Copy(filePath, Path.Combine(My.Application.Info.DirectoryPath, Path.GetFileName(filePath)), True)
            File.Delete(filePath)
        Next

        With NotifyIcon1
            .BalloonTipTitle = "Aurora sucessfully updated"
            .BalloonTipText = "Updates were sucessfully installed. Please check regularly to ensure Aurora is up to date."
            .Visible = True
            .ShowBalloonTip(10000)
        End With
        MessageBox.Show("Updates successfully installed.", "Updates", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Both the install tab's and the up-to-date tab's close buttons end the form.
    ''' </summary>
    Private Sub btnInstallClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInstallClose.Click, btnUptodateClose.Click
        Me.Close()
    End Sub
#End Region

    ''' <summary>
    ''' Lists the full names of the assemblies currently loaded in the given domain in a message
    ''' box.
    ''' </summary>
    Private Sub ShowLoadedAssemblies(ByVal targetAppDomain As AppDomain)
        Dim assemblies() As System.Reflection.Assembly
        Dim assembly As System.Reflection.Assembly
        Dim assemblyList As String

        assemblyList = ""
        assemblies = targetAppDomain.GetAssemblies()

        For Each assembly In assemblies
            assemblyList += assembly.FullName + vbCrLf
        Next

        MsgBox("Assemblies loaded in: " + targetAppDomain.FriendlyName + vbCrLf + assemblyList)
    End Sub
End Class
