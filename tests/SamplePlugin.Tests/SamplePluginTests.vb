Imports System.IO
Imports System.Windows.Forms
Imports DataManager
Imports PluginAPI
Imports PluginHost
Imports Xunit

''' <summary>
''' Created inside the plug-in's AppDomain: a Windows Forms timer on the calling thread that records
''' and closes every message box the plug-in shows there, so no test waits on a modal dialog.
''' </summary>
Public Class MessageBoxCloser
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Filled on the timer's thread and read through Shown, possibly from another AppDomain.
    ''' </summary>
    Private ReadOnly _shown As New List(Of String)
    ''' <summary>
    ''' Enabled at construction, so it starts at once; a Windows Forms timer only fires while its
    ''' thread pumps messages, which a modal message box does.
    ''' </summary>
    Private WithEvents _timer As New Timer With {.Interval = 100, .Enabled = True}

    Public ReadOnly Property Shown As String()
        Get
            ' Returns a new array on each call, a snapshot of what has been recorded so far.
            Return _shown.ToArray()
        End Get
    End Property

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        ' Copied with ToList because closing a form changes Application.OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' Reads every non-public instance String field of the form, so the entry carries the
            ' dialog's text as well as its caption.
            Dim texts = From fi In f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                        Where fi.FieldType Is GetType(String) Select CStr(fi.GetValue(f))
            ' Entries take the form "caption: text", which the tests match with StartsWith and
            ' Contains.
            _shown.Add(f.Text & ": " & String.Join(" ", texts))
            f.Close()
        Next
    End Sub

    Public Shared Function StartIn(domain As AppDomain) As MessageBoxCloser
        ' The constructor runs inside the given domain, so the timer watches that domain's forms;
        ' the caller gets back a proxy.
        Return CType(domain.CreateInstanceAndUnwrap(GetType(MessageBoxCloser).Assembly.FullName, GetType(MessageBoxCloser).FullName), MessageBoxCloser)
    End Function
End Class

Public Class SamplePluginTests
    Private Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    Private Function LoadedHost(database As String) As HostForm
        Dim host As New HostForm
        ' The database argument is a file path, or Nothing when no project is loaded.
        host.Load(Path.Combine(Folder, "SamplePlugin.dll"), database)
        Return host
    End Function

    Private Shared Function ClickSummary(host As HostForm) As String()
        ' Started before the click, because the click does not return until the modal summary box
        ' is closed.
        Dim closer = MessageBoxCloser.StartIn(host.PluginDomain)
        host.PluginsMenu.DropDownItems(0).PerformClick()
        Return closer.Shown
    End Function

    <Fact>
    Public Sub ThePluginLoadsInItsOwnDomainAndCountsTheProjectsElements()
        Dim cs As String = ProjectDatabase.Create()
        Dim db As New DatabaseAccess(cs)
        ' One OXC, two access routers, three backbone routers, one multiplexer and one amplifier,
        ' matching the counts asserted below.
        Dim types() As ElementType = {ElementType.OXC, ElementType.ACCESS_ROUTER, ElementType.ACCESS_ROUTER, ElementType.BACKBONE_ROUTER,
                                      ElementType.BACKBONE_ROUTER, ElementType.BACKBONE_ROUTER, ElementType.MUX, ElementType.AMPLIFIER}
        For i As Integer = 0 To types.Length - 1
            db.Element.Add(New ELEMENT With {.ID = i, .Name = "E" & i, .Type = types(i)})
        Next
        ' Takes the text between "Data Source=" and the first semicolon, so "Data
        ' Source=p.db;Version=3" gives "p.db".
        Dim host As HostForm = LoadedHost(cs.Substring("Data Source=".Length).Split(";"c)(0))

        ' A transparent proxy shows that the plug-in object lives in another AppDomain.
        Assert.True(Runtime.Remoting.RemotingServices.IsTransparentProxy(host.Plugin))
        Assert.Equal("Project Summary", host.PluginsMenu.DropDownItems.Cast(Of ToolStripItem)().Single().Text)
        Dim shown As String = ClickSummary(host).Single()
        Assert.StartsWith("Project Summary:", shown)
        Assert.Contains("Number of OXCs: 1", shown)
        Assert.Contains("Number of Access Routers: 2", shown)
        Assert.Contains("Number of Backbone Routers: 3", shown)
        Assert.Contains("Number of Multiplexers: 1", shown)
        ' Unloading the domain releases the plug-in assembly and the closer's timer.
        AppDomain.Unload(host.PluginDomain)
    End Sub

    <Fact>
    Public Sub WithoutAProjectNothingIsCounted()
        Dim host As HostForm = LoadedHost(Nothing)
        Dim shown As String = ClickSummary(host).Single()
        Assert.StartsWith("Project not loaded:", shown)
        Assert.Contains("Please load a project before you run this plug-in", shown)
        Assert.DoesNotContain("Number of", shown)
        AppDomain.Unload(host.PluginDomain)
    End Sub

    <Fact>
    Public Sub AnAssemblyWithoutAPluginIsRefused()
        ' ApplicationBase points at the test folder, so the new domain resolves PluginAPI and
        ' DataManager there.
        Dim domain = AppDomain.CreateDomain("plugins", Nothing, New AppDomainSetup With {.ApplicationBase = Folder})
        Dim closer = MessageBoxCloser.StartIn(domain)
        Dim loader = CType(domain.CreateInstanceFromAndUnwrap(Path.Combine(Folder, "PluginAPI.dll"), GetType(RemotePluginLoader).FullName), RemotePluginLoader)
        ' DataManager.dll holds no plug-in type, so activation must throw and also show exactly
        ' one message box.
        Assert.Throws(Of InvalidOperationException)(Function() loader.ActivatePlugin(Path.Combine(Folder, "DataManager.dll")))
        Assert.Contains("is not a valid Aurora plug-in", closer.Shown.Single())
        AppDomain.Unload(domain)
    End Sub
End Class
