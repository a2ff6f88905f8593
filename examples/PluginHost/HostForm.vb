' The host's part of the plug-in contract and no more: a window with a plug-ins menu, an IAurora that
' crosses into the plug-in's AppDomain, and the loading through RemotePluginLoader.
' Usage: PluginHost.exe [project.db] [plugin.dll]   (the plug-in defaults to SamplePlugin.dll beside the host)
Imports System.IO
Imports PluginAPI

Public Class HostForm
    Inherits Form

    ''' <summary>
    ''' Aurora.AddMenuItem adds the plug-in's items here, and each item's position becomes the index
    ''' passed back to Menu_Click.
    ''' </summary>
    Public ReadOnly PluginsMenu As New ToolStripMenuItem("Plug-ins")
    ''' <summary>
    ''' Menu clicks call back through this field. It stays Nothing if Load fails before activation.
    ''' </summary>
    Public Plugin As IPlugin
    Public PluginDomain As AppDomain

    Public Shared Sub Main(args As String())
        Application.EnableVisualStyles()
        ' The first argument not ending in ".dll" (case-insensitive) is the database, and the
        ' first one that does is the plug-in. For example, "a.DLL p.db" gives plug-in a.DLL and
        ' database p.db, whatever their order.
        Dim database As String = args.FirstOrDefault(Function(a) Not a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase))
        ' If with two operands falls back to SamplePlugin.dll in the host's folder when no .dll
        ' argument is given.
        Dim plugin As String = If(args.FirstOrDefault(Function(a) a.EndsWith(".dll", StringComparison.OrdinalIgnoreCase)),
                                  Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SamplePlugin.dll"))
        Dim form As New HostForm
        ' Full paths make both independent of the working directory. A missing database stays
        ' Nothing, which makes ProjectLoaded false. Loading happens before Application.Run, so the
        ' plug-in's menu items exist when the window first shows.
        form.Load(Path.GetFullPath(plugin), If(database Is Nothing, Nothing, Path.GetFullPath(database)))
        Application.Run(form)
    End Sub

    Public Sub New()
        Text = "Plug-in host"
        Size = New Drawing.Size(400, 200)
        Dim menu As New MenuStrip
        menu.Items.Add(PluginsMenu)
        Controls.Add(menu)
        MainMenuStrip = menu
    End Sub

    ''' <summary>Loads the plug-in in a new AppDomain based on its folder and hands it the host.</summary>
    Public Overloads Sub Load(pluginPath As String, database As String)
        Try
            Dim folder As String = Path.GetDirectoryName(pluginPath)
            ' Setting the domain's ApplicationBase to the plug-in folder makes that folder the
            ' base from which the new domain resolves the plug-in's assemblies.
            PluginDomain = AppDomain.CreateDomain("plugins", Nothing, New AppDomainSetup With {.ApplicationBase = folder})
            ' The loader is built inside the plug-in domain from the PluginAPI.dll in the
            ' plug-in's folder, so that file must be there. A missing file lands in the Catch
            ' below.
            Dim loader = CType(PluginDomain.CreateInstanceFromAndUnwrap(Path.Combine(folder, "PluginAPI.dll"),
                                                                      GetType(RemotePluginLoader).FullName), RemotePluginLoader)
            Plugin = loader.ActivatePlugin(pluginPath)
            ' Aurora derives from MarshalByRefObject, so the plug-in gets a proxy and its calls
            ' run on the host's domain against the real form.
            Plugin.InitializePlugin(New Aurora(Me, database))
        Catch ex As Exception
            ' On any failure the error is shown and the window still runs, without the plug-in's
            ' menu items.
            MessageBox.Show(pluginPath & " was not loaded: " & ex.ToString(), "Plug-in host", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class

''' <summary>The host object handed to plug-ins; it lives in the host's domain.</summary>
Public Class Aurora
    Inherits MarshalByRefObject
    Implements IAurora

    Private ReadOnly _form As HostForm
    Private ReadOnly _database As String

    Public Sub New(form As HostForm, database As String)
        _form = form
        _database = database
    End Sub

    Public Sub AddMenuItem(Caption As String) Implements IAurora.AddMenuItem
        ' The count is read before the add, so the first item gets index 0 and the second gets 1.
        ' The lambda captures this local, not the count at click time.
        Dim index As Integer = _form.PluginsMenu.DropDownItems.Count
        _form.PluginsMenu.DropDownItems.Add(Caption, Nothing, Sub() _form.Plugin.Menu_Click(index))
    End Sub

    Public ReadOnly Property ProjectLoaded As Boolean Implements IAurora.ProjectLoaded
        Get
            Return _database IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property DatabaseConnectionString As String Implements IAurora.DatabaseConnectionString
        Get
            ' The format matches the connection strings built by the examples and tests. Without a
            ' project the result is an empty string.
            Return If(_database Is Nothing, "", "Data Source=" & _database & ";Version=3")
        End Get
    End Property

#Region "Members no plug-in calls"
    Public Property TrafficMatrix As Double(,) Implements IAurora.TrafficMatrix
        Get
            ' Every member in this region throws, so a plug-in that calls one gets a
            ' NotSupportedException back across the domain boundary.
            Throw New NotSupportedException()
        End Get
        Set(value As Double(,))
            Throw New NotSupportedException()
        End Set
    End Property
    Public ReadOnly Property AdjacencyMatrix As Integer(,) Implements IAurora.AdjacencyMatrix
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public ReadOnly Property UtilizationMatrix As Double(,) Implements IAurora.UtilizationMatrix
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Property FibersPerLink As Integer Implements IAurora.FibersPerLink
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Integer)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Property LightpathsPerFiber As Integer Implements IAurora.LightpathsPerFiber
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Integer)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Property TrafficPerLightpath As Integer Implements IAurora.TrafficPerLightpath
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Integer)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Sub PopulationDistribution(number As Integer, elementType As Integer, locationID As ArrayList) Implements IAurora.PopulationDistribution
        Throw New NotSupportedException()
    End Sub
    Public Function Dijkstra(srcID As Integer, dstID As Integer, adjacencyMatrix(,) As Integer) As Integer() Implements IAurora.Dijkstra
        Throw New NotSupportedException()
    End Function
    Public Sub RedimensionArrays() Implements IAurora.RedimensionArrays
        Throw New NotSupportedException()
    End Sub
    Public Sub ReBuildWAData() Implements IAurora.ReBuildWAData
        Throw New NotSupportedException()
    End Sub
    Public Sub FirstFit(LightPaths As Integer, Path() As Integer, ByRef DataSet As DataSet) Implements IAurora.FirstFit
        Throw New NotSupportedException()
    End Sub
    Public Sub LeastUsed(LightPaths As Integer, Path() As Integer, ByRef DataSet As DataSet) Implements IAurora.LeastUsed
        Throw New NotSupportedException()
    End Sub
    Public Sub MostUsed(LightPaths As Integer, Path() As Integer, ByRef DataSet As DataSet) Implements IAurora.MostUsed
        Throw New NotSupportedException()
    End Sub
    Public Sub LeastLoaded(LightPaths As Integer, Path() As Integer, ByRef DataSet As DataSet) Implements IAurora.LeastLoaded
        Throw New NotSupportedException()
    End Sub
    Public Function FirstFit(Lightpaths As Integer, Path() As Integer) As Object() Implements IAurora.FirstFit
        Throw New NotSupportedException()
    End Function
    Public Function LeastUsed(Lightpaths As Integer, Path() As Integer) As Object() Implements IAurora.LeastUsed
        Throw New NotSupportedException()
    End Function
    Public Function MostUsed(Lightpaths As Integer, Path() As Integer) As Object() Implements IAurora.MostUsed
        Throw New NotSupportedException()
    End Function
    Public Function LeastLoaded(Lightpaths As Integer, Path() As Integer) As Object() Implements IAurora.LeastLoaded
        Throw New NotSupportedException()
    End Function
    Public Sub HighlightLinks(LinkID() As Integer) Implements IAurora.HighlightLinks
        Throw New NotSupportedException()
    End Sub
    Public Sub NetworkUsage(ByRef OXCPorts As Integer, ByRef BRPorts As Integer, ByRef lightpathCount As Integer, ByRef fiberLength As Double) Implements IAurora.NetworkUsage
        Throw New NotSupportedException()
    End Sub
    Public Sub Debug(Text As String) Implements IAurora.Debug
        Throw New NotSupportedException()
    End Sub
    Public Sub Debug(Text As String, ParamArray args() As Object) Implements IAurora.Debug
        Throw New NotSupportedException()
    End Sub
    Public Sub Plot(ByRef xValues() As Integer, ByRef yValues() As Double) Implements IAurora.Plot
        Throw New NotSupportedException()
    End Sub
    Public Function CreateGraph(title As String) As Object Implements IAurora.CreateGraph
        Throw New NotSupportedException()
    End Function
#End Region
End Class
