''' <summary>
''' Carries a download's percent complete together with the zero-based position in the download list
''' of the file being fetched, so listeners know which file the percentage describes.
''' </summary>
Public Class DownloadProgressEventArgs
Inherits EventArgs

    Private _progressPercentage As Integer
    Private _fileIndex As Integer

    Public Sub New(ByVal ProgressPercentage As Integer, ByVal FileIndex As Integer)

        _progressPercentage = ProgressPercentage
        _fileIndex = FileIndex

    End Sub

    Public ReadOnly Property ProgressPercentage() As Integer
        Get
            Return _progressPercentage
        End Get
    End Property

    Public ReadOnly Property FileIndex() As Integer
        Get
            Return _fileIndex
        End Get
    End Property

End Class
