Option Strict On

Imports PluginAPI
Imports DataManager
Imports System.Text
Imports System.Windows.Forms
''' <summary>
''' This is a sample plugin for the Aurora viewer.
''' </summary>
''' <remarks>This demonstrates the basic functionality of a plugin class.</remarks>
Public Class Plugin1
    Inherits MarshalByRefObject
    Implements IPlugin

    Private _dAccess As DataManager.DatabaseAccess
    Private _Aurora As PluginAPI.IAurora

    Sub InitializePlugin(ByVal Aurora As PluginAPI.IAurora) Implements IPlugin.InitializePlugin

        'This subroutine is called when the plugin loads successfully
        Aurora.AddMenuItem("Project Summary")
        ' The connection string is read only once, at load, and every later click reuses this
        ' DatabaseAccess.
        _dAccess = New DataManager.DatabaseAccess(Aurora.DatabaseConnectionString)
        ' Menu_Click uses both fields without a Nothing check, so clicks must come after this
        ' method has run.
        _Aurora = Aurora

    End Sub

    ''' <summary>
    ''' If this plug-in had requested a menu item be added with the "AddMenuItem" method, then
    ''' this method will be called whenever the item is clicked.
    ''' </summary>
    ''' <param name="index">The index of the menu item that was clicked.</param>
    Sub Menu_Click(ByVal index As Integer) Implements IPlugin.Menu_Click

        'For the sample we won't even use the index parameter, but if multiple menu items were added
        'then this would tell which of the items was clicked.

        'This example will just display a few statistics about the currently loaded Aurora project

        If Not _Aurora.ProjectLoaded Then
            'Don't have an Aurora project loaded, post a message box to the user
            MessageBox.Show("Please load a project before you run this plug-in", "Project not loaded", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Stopping here keeps the counts below from querying data when no project is open.
            Exit Sub
        End If

        Dim sb As New StringBuilder
        sb.AppendLine("Elements existing in the current project:")
        ' Each count is a separate call, and the trailing ControlChars.NewLine puts every count on
        ' its own line in the message box.
        sb.AppendFormat("Number of OXCs: {0}{1}", _
                _dAccess.Element.Count(ElementType.OXC), ControlChars.NewLine)
        sb.AppendFormat("Number of Access Routers: {0}{1}", _
                _dAccess.Element.Count(ElementType.ACCESS_ROUTER), ControlChars.NewLine)
        sb.AppendFormat("Number of Backbone Routers: {0}{1}", _
                _dAccess.Element.Count(ElementType.BACKBONE_ROUTER), ControlChars.NewLine)
        sb.AppendFormat("Number of Multiplexers: {0}{1}", _
                _dAccess.Element.Count(ElementType.MUX), ControlChars.NewLine)

        MessageBox.Show(sb.ToString, "Project Summary", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

End Class
