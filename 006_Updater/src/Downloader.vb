' Downloads a list of URLs one after another, each asynchronously, into DownloadDirectory.
' StartDownload calls QueueNextFile, which starts the next URL not yet recorded as downloaded. The
' completion handler records that URL, advances the shared _fileIndex, and then either queues the
' next file or raises DownloadComplete. Cancellation or an error stops the chain without advancing
' the index.
Imports System.Collections.Specialized
Imports System.Net

Public Class Downloader

    Private WithEvents _webClient As New WebClient

    Private _downloadDirectory As String
    Private _filesToDownload As New StringCollection
    Private _downloadedFiles As New StringCollection
    Private _isDownloading As Boolean = False
    Private _fileIndex As Integer = 0

    Public Event DownloadComplete(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DownloadProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressEventArgs)

    Public Property DownloadDirectory() As String
        Get
            Return _downloadDirectory
        End Get
        Set(ByVal value As String)
            _downloadDirectory = value
        End Set
    End Property

    Public Property FilesToDownload() As StringCollection
        Get
            Return _filesToDownload
        End Get
        Set(ByVal value As StringCollection)
            _filesToDownload = value
        End Set
    End Property

    Public Property IsDownloading() As Boolean
        Get
            Return _isDownloading
        End Get
        Set(ByVal value As Boolean)
            _isDownloading = value
        End Set
    End Property

    Public Sub StartDownload()

        If IsDownloading = True Then

            Exit Sub

        End If

        ' A new client is created because the last completion disposes the old one; assigning the
        ' WithEvents field moves the Handles subscriptions to it.
        _webClient = New WebClient

        QueueNextFile()

    End Sub

    Public Sub CancelDownload()

        If IsDownloading = True Then

            _webClient.CancelAsync()

        End If

    End Sub

    Private Sub QueueNextFile()
        'Loop through file list

        Dim FileURL As String = ""
        Dim file_name As String = ""

        While _fileIndex < _filesToDownload.Count

            FileURL = _filesToDownload(_fileIndex)
            file_name = FileURL.Substring(FileURL.LastIndexOf("/") + 1)

            ' A URL already in _downloadedFiles is passed over by advancing the index.
            If (_downloadedFiles.Contains(FileURL) = False) Then

                IsDownloading = True

                Try

                    _webClient.DownloadFileAsync(New Uri(FileURL), DownloadDirectory & "\" & file_name)

                Catch ex As Exception

                    ' If starting the download throws, _fileIndex stays put, so the next
                    ' StartDownload tries the same URL again.
                    IsDownloading = False
                    MsgBox(ex.Message)

                End Try

                ' Only one file is started per call; the completion handler calls back in to
                ' continue the loop.
                Exit While

            End If

            _fileIndex = _fileIndex + 1

        End While

    End Sub

    Private Sub _webClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles _webClient.DownloadFileCompleted

        ' Cancel and error paths return before the index advances, so a later StartDownload
        ' resumes at this same file.
        If e.Cancelled = True Then

            IsDownloading = False
            Exit Sub

        ElseIf Not e.Error Is Nothing Then

            IsDownloading = False
            MsgBox(e.Error.ToString, MsgBoxStyle.Exclamation, "Error")
            Exit Sub

        End If

        _downloadedFiles.Add(_filesToDownload(_fileIndex))
        _fileIndex = _fileIndex + 1
        IsDownloading = False

        ' For example, with three URLs the third success raises the index to 3 and ends the run.
        If _fileIndex = _filesToDownload.Count Then

            RaiseEvent DownloadComplete(Me, New EventArgs)

            _webClient.Dispose()

        Else

            QueueNextFile()

        End If

    End Sub

    Private Sub _webClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles _webClient.DownloadProgressChanged

        ' Tags the percentage with the index of the file currently being fetched.
        Dim ProgressEventArgs As DownloadProgressEventArgs = New DownloadProgressEventArgs(e.ProgressPercentage, _fileIndex)
        RaiseEvent DownloadProgressChanged(Me, ProgressEventArgs)

    End Sub

End Class
