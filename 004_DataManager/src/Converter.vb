Option Strict On
Option Explicit On
Imports System.Data
''' <summary>
''' Keeps the loaded IDs in their list order and maps each list position to its ID and each ID
''' back to its position.
''' </summary>
Public Class Converter
    ''' <summary>
    ''' The list and both maps stay in step: for every position i, _indexToID(i) = _id(i) and
    ''' _idToIndex(_id(i)) = i.
    ''' </summary>
    Private _indexToID As Dictionary(Of Integer, Integer)
    Private _idToIndex As Dictionary(Of Integer, Integer)
    Private _id As ArrayList
    Private _customQuery As String
    Private _SQL As String
    Private _connStr As String
    Private _conType As ConverterLoadTypes
    Private Const ALL_ELEMENTS As String = "SELECT ID FROM  Element ORDER BY ID"
    Private Const ALL_LINKS As String = "SELECT ID FROM Link ORDER BY ID"



#Region "Constructors"
    Public Sub New()
        MyBase.New()
        _indexToID = New Dictionary(Of Integer, Integer)
        _idToIndex = New Dictionary(Of Integer, Integer)
        _id = New ArrayList()
    End Sub
    Public Sub New(ByVal ConnectionString As String)
        Me.New()
        _connStr = ConnectionString
    End Sub
#End Region
#Region "Properties"
    ReadOnly Property Count() As Integer
        Get
            Return _id.Count
        End Get
    End Property

    Property CustomQuery() As String
        Get
            Return _customQuery
        End Get
        Set(ByVal Value As String)
            _customQuery = Value
            ' The query takes effect at once only when Custom_Query is already selected;
            ' otherwise DataToLoad copies it in later, so the two may be set in either order.
            If _conType = ConverterLoadTypes.Custom_Query Then
                _SQL = _customQuery
            End If
        End Set
    End Property

    ''' <summary>
    ''' _SQL is set only here and in CustomQuery, so DataToLoad must be set before Synchronize,
    ''' even for the default All_Elements.
    ''' </summary>
    Property DataToLoad() As ConverterLoadTypes
        Get
            Return _conType
        End Get
        Set(ByVal Value As ConverterLoadTypes)
            'Determine SQL statement to use if datatoload is set
            Select Case Value
                Case ConverterLoadTypes.All_Elements
                    _SQL = ALL_ELEMENTS
                Case ConverterLoadTypes.All_Links
                    _SQL = ALL_LINKS
                Case ConverterLoadTypes.Custom_Query
                    _SQL = _customQuery
                Case Else
                    ' Guards against an integer cast to ConverterLoadTypes outside 0 to 2;
                    ' _conType keeps its old value.
                    Throw New ArgumentOutOfRangeException("Invalid converter type specified")

            End Select
            _conType = Value
        End Set
    End Property

    Property ConnectionString() As String
        Get
            Return _connStr
        End Get
        Set(ByVal Value As String)
            _connStr = Value
        End Set
    End Property

#End Region
#Region "Methods"
    ''' <summary>
    ''' Converts IpNet entity's position in the dataset to the ID number of the element
    ''' </summary>
    ''' <param name="index">Position in dataset</param>
    ''' <returns>ID number used by IpNet application</returns>
    ''' <remarks> IpNet uses a an ID number to uniquely identify elements and links.
    ''' While the positions of these components are externally stored in a dataset
    ''' which caches the id's, their position may not match their id.
    ''' This allows for the id of a link/element to be converted to an id used by IpNet
    ''' </remarks>
    Function IndexToID(ByVal index As Integer) As Integer
        ' An index with no entry throws KeyNotFoundException rather than returning a default.
        Return _indexToID(index)

    End Function
    ''' <summary>
    ''' Converts either a link or node from it's ID number to its list position
    ''' </summary>
    ''' <param name="id">ID number of the element</param>
    ''' <returns>Position in internal array</returns>
    ''' <remarks>
    '''IpNet uses an ID number to uniquely identify elements and links.
    ''' While the positions of these components are externally stored in a dataset
    ''' which caches the id's, their position may not match their id.
    ''' This allows for the id of a link/element to be converted to its position
    ''' </remarks>
    Function IDToIndex(ByVal id As Integer) As Integer
        ' An ID that was never loaded or added throws KeyNotFoundException.
        Return _idToIndex(id)
    End Function
    Default ReadOnly Property Item(ByVal index As Integer) As Integer
        Get
            ' Reads the list directly and skips the maps; an out-of-range index throws
            ' ArgumentOutOfRangeException.
            Return CInt(_id.Item(index))
        End Get
    End Property
    ''' <summary>
    ''' Replaces the whole list with the query result. The first column must hold Int32 IDs, and
    ''' rows keep the order the query returns them in.
    ''' </summary>
    Sub Synchronize()
        'Connects to the database and retrieves a group of id numbers
        'only the list of ID's are retrieved
        Dim cnt As Integer
        Dim cn As OleDbConnection = New OleDbConnection(Me.ConnectionString)
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.Connection = cn
        cmd.CommandText = _SQL
        cmd.CommandType = CommandType.Text
        Dim reader As OleDbDataReader = Nothing

        Try
            cn.Open()
            reader = cmd.ExecuteReader()
            ' The empty-result check runs before Clear, so a query with no rows throws and
            ' leaves the previous IDs untouched.
            If Not reader.HasRows Then Throw New ArgumentException("The query did not return any results.")
            Clear()
            While reader.Read
                _id.Add(reader.GetInt32(0))
                _indexToID.Add(cnt, reader.GetInt32(0))
                ' A repeated ID throws here and leaves the list only partly loaded.
                _idToIndex.Add(reader.GetInt32(0), cnt)
                cnt += 1
            End While
        Catch ex As Exception
            Throw
        Finally
            If Not reader Is Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
            End If
            ' Runs on success and on failure, so the connection is closed even when the query
            ' or a duplicate ID throws.
            cn.Close()
        End Try
    End Sub
    Sub Add(ByVal id As Integer)
        ' ArrayList.Add returns the new item's position, which is the old Count. A duplicate
        ' ID throws on the last Add after the list and the index map already hold it.
        Dim cnt As Integer = _id.Add(id)
        _indexToID.Add(cnt, id)
        _idToIndex.Add(id, cnt)

    End Sub
    ''' <summary>
    ''' Only the first copy of the ID is removed. An ID that is not in the list leaves it
    ''' unchanged.
    ''' </summary>
    Function Remove(ByVal id As Integer) As Boolean
        ' This code is interesting
        ' IpNet uses arrays to store data
        ' In many occasions objects are removed from the array
        ' When an objct is removed from an array, all elements all shifted to fill the data's place
        ' If you remove element 3, element 5 becomes element 4 and so on
        ' This creates a problem when attempting to data index'
        ' therefore the hashtable is cleared and rebuilt
        Dim found As Boolean = _id.Contains(id)
        _id.Remove(id)
        UpdateList()
        Return found
    End Function
    Function RemoveAt(ByVal index As Integer) As Boolean
        ' A negative index passes this check, and ArrayList.RemoveAt then throws
        ' ArgumentOutOfRangeException.
        If index < Me.Count Then
            _id.RemoveAt(index)
            UpdateList()
            Return True
        Else
            Throw New IndexOutOfRangeException
        End If
    End Function
    ''' <summary>
    ''' All three collections are cleared together to keep them in step.
    ''' </summary>
    Sub Clear()
        _id.Clear()
        _indexToID.Clear()
        _idToIndex.Clear()
    End Sub
    Private Sub UpdateList()
        ' This code is interesting
        ' IpNet uses arrays to store data
        ' In many occasions objects are removed from the array
        ' When an objct is removed from an array, all elements all shifted to fill the data's place
        ' If you remove element 3, element 5 becomes element 4 and so on
        ' This creates a problem when attempting to data index'
        ' therefore the hashtable is cleared and rebuilt


        'Clear the hash tables
        _indexToID.Clear()
        _idToIndex.Clear()
        ' Rebuild the table
        For i As Integer = 0 To _id.Count - 1
            ' For example, after removing 20 from 10, 20, 30, position 1 maps to 30 and 30
            ' maps back to 1.
            _indexToID.Add(i, CInt(_id.Item(i)))
            _idToIndex.Add(CInt(_id.Item(i)), i)
        Next
    End Sub
#End Region
End Class
