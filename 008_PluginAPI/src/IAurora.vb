''' <summary>
''' This is the host side of the contract, handed to each plugin through InitializePlugin. Each
''' assignment algorithm comes in two forms. One writes into a DataSet passed ByRef, which lets
''' the host replace the caller's DataSet reference. The other returns an Object array. Dijkstra
''' takes its adjacency matrix as an argument instead of reading AdjacencyMatrix, so a plugin
''' can pass any matrix of the same shape. Plot takes its arrays ByRef, so the host may assign
''' new arrays to the caller's variables. TrafficMatrix has a setter, while the adjacency and
''' utilization matrices are read-only properties. Even so, callers receive array references and
''' can still write to their elements.
''' </summary>
Public Interface IAurora

#Region "Plugin framework"
    ''' <summary>
    ''' Add a new menu item to the plugin menu
    ''' </summary>
    ''' <param name="Caption">Display text</param>
    Sub AddMenuItem(ByVal Caption As String)

#End Region
#Region "Project properties"
    ''' <summary>
    ''' Is a project loaded
    ''' </summary>
    ReadOnly Property ProjectLoaded() As Boolean
    ''' <summary>
    ''' Get the Connection string
    ''' </summary>
    ReadOnly Property DatabaseConnectionString() As String
    ''' <summary>
    ''' Access to the traffic Matrix from the active layer
    ''' </summary>
    Property TrafficMatrix() As Double(,)
    ''' <summary>
    ''' Access to the Adjacency matrix from the active layer
    ''' </summary>
    ReadOnly Property AdjacencyMatrix() As Integer(,)

#Region "Wavelength assignment properties"
    ''' <summary>
    ''' Access to the utilization matrix and the internal datasets
    ''' </summary>
    ReadOnly Property UtilizationMatrix() As Double(,)
    ''' <summary>
    ''' Populate the utilization matrix based on the number of elements and the type of location distribution
    ''' </summary>
    ''' <param name="number">Number of elements</param>
    ''' <param name="elementType">type of distribution - ROADM, Junction or Random</param>
    ''' <param name="locationID">Id of the location to distribute elements from</param>
    Sub PopulationDistribution(ByVal number As Integer, _
                               ByVal elementType As Integer, _
                               ByVal locationID As ArrayList)

    ''' <summary>
    ''' Find the shortest path using dijkstra
    ''' </summary>
    ''' <returns>Array containing the linkID along the path</returns>
    Function Dijkstra(ByVal srcID As Integer, _
                      ByVal dstID As Integer, ByVal adjacencyMatrix(,) As Integer) As Integer()

    ''' <summary>
    ''' Redimension all the arrays to to grow the nodes and link array based on network size changes
    ''' </summary>
    Sub RedimensionArrays()

    ''' <summary>
    ''' Build the wAuroraData array and lookup arrays based on node links
    ''' </summary>
    Sub ReBuildWAData()

#Region "Assignment algorithms"
    ''' <summary>
    ''' Calculate First Fit Algorithm to the utilization matrix
    ''' </summary>
    ''' <param name="LightPaths">Number of lightpaths to assign</param>
    ''' <param name="Path">Path that the lightpaths will follow</param>
    Sub FirstFit(ByVal LightPaths As Integer, ByVal Path() As Integer, ByRef DataSet As DataSet)

    ''' <summary>
    ''' Calculate Least Used Algorithm to the utilization matrix
    ''' </summary>
    ''' <param name="LightPaths">Number of lightpaths to assign</param>
    ''' <param name="Path">Path that the lightpaths will follow</param>
    Sub LeastUsed(ByVal LightPaths As Integer, ByVal Path() As Integer, ByRef DataSet As DataSet)

    ''' <summary>
    ''' Calculate Most Used Algorithm to the utilization matrix
    ''' </summary>
    ''' <param name="LightPaths">Number of lightpaths to assign</param>
    ''' <param name="Path">Path that the lightpaths will follow</param>
    Sub MostUsed(ByVal LightPaths As Integer, ByVal Path() As Integer, ByRef DataSet As DataSet)

    ''' <summary>
    ''' Calculate Least Loaded Algorithm to the utilization matrix
    ''' </summary>
    ''' <param name="LightPaths">Number of lightpaths to assign</param>
    ''' <param name="Path">Path that the lightpaths will follow</param>
    Sub LeastLoaded(ByVal LightPaths As Integer, ByVal Path() As Integer, ByRef DataSet As DataSet)

    ''' <summary>
    ''' Calculate First Fit Algorithm to the utilization matrix
    ''' </summary>
    ''' <param name="LightPaths">Number of lightpaths to assign</param>
    ''' <param name="Path">Path that the lightpaths will follow</param>
    Function FirstFit(ByVal Lightpaths As Integer, ByVal Path() As Integer) As Object()

    ''' <summary>
    ''' Calculate Least Used Algorithm to the utilization matrix
    ''' </summary>
    ''' <param name="LightPaths">Number of lightpaths to assign</param>
    ''' <param name="Path">Path that the lightpaths will follow</param>
    Function LeastUsed(ByVal Lightpaths As Integer, ByVal Path() As Integer) As Object()

    ''' <summary>
    ''' Calculate Most Used Algorithm to the utilization matrix
    ''' </summary>
    ''' <param name="LightPaths">Number of lightpaths to assign</param>
    ''' <param name="Path">Path that the lightpaths will follow</param>
    Function MostUsed(ByVal Lightpaths As Integer, ByVal Path() As Integer) As Object()

    ''' <summary>
    ''' Calculate Least Loaded Algorithm to the utilization matrix
    ''' </summary>
    ''' <param name="LightPaths">Number of lightpaths to assign</param>
    ''' <param name="Path">Path that the lightpaths will follow</param>
    Function LeastLoaded(ByVal Lightpaths As Integer, ByVal Path() As Integer) As Object()

#End Region
#Region "Settings"
    ''' <summary>
    ''' These three settings have setters, so a plugin can change them as well as read them.
    ''' </summary>
    Property FibersPerLink() As Integer
    Property LightpathsPerFiber() As Integer
    Property TrafficPerLightpath() As Integer

#End Region

    ''' <summary>
    ''' Highlight the links to the specified index
    ''' </summary>
    Sub HighlightLinks(ByVal LinkID() As Integer)

    ''' <summary>
    ''' All four figures come back only through the ByRef arguments. Passing a literal or an
    ''' expression hands over a temporary, and that result is lost.
    ''' </summary>
    Sub NetworkUsage(ByRef OXCPorts As Integer, ByRef BRPorts As Integer, ByRef lightpathCount As Integer, ByRef fiberLength As Double)
#End Region
#End Region

    ''' <summary>
    ''' A call with Text alone binds to this overload, not to the ParamArray form below.
    ''' </summary>
    Sub Debug(ByVal Text As String)
    ''' <summary>
    ''' Any number of trailing arguments, including none, can follow Text here.
    ''' </summary>
    Sub Debug(ByVal Text As String, ByVal ParamArray args() As Object)

    ''' <summary>
    ''' Plot the values based on the x and y values passed to this procdure
    ''' </summary>
    ''' <param name="xValues">x values</param>
    ''' <param name="yValues">y values</param>
    Sub Plot(ByRef xValues() As Integer, ByRef yValues() As Double)
    ''' <summary>
    ''' Create a graph form
    ''' </summary>
    ''' <param name="title">Caption of the graph</param>
    ''' <returns>Graph Form object</returns>
    Function CreateGraph(ByVal title As String) As Object




End Interface
