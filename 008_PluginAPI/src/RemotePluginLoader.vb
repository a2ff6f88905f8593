Imports System.Reflection

''' <summary>
''' A class to load in a seperate AppDomain to allow plugins to be unloaded from Aurora
''' </summary>
Public Class RemotePluginLoader
    Inherits MarshalByRefObject

    Private bfi As System.Reflection.BindingFlags = BindingFlags.Instance Or _
                                                    BindingFlags.Public Or _
                                                    BindingFlags.CreateInstance

    ''' <summary>
    ''' Loads an assembly.
    ''' </summary>
    ''' <param name="assemblyFile">The name of the file to load</param>
    ''' <param name="typeName">The type to activate</param>
    ''' <param name="constructArgs">Any constructor arguments</param>
    ''' <returns>An instance of the plugin (proxied) </returns>
    Public Function Create(ByVal assemblyFile As String, _
                           ByVal typeName As String, _
                           ByVal constructArgs() As Object) As IPlugin

        Dim objType As New Object
        Dim objDLL As Assembly

        ' AppDomain.Load takes an assembly display name found by this domain's probing rules,
        ' not a file path.
        objDLL = System.AppDomain.CurrentDomain.Load(assemblyFile)
        objType = objDLL.CreateInstance(typeName)

        ' A typeName that is not found gives Nothing and returns Nothing; a type that does not
        ' implement IPlugin throws InvalidCastException.
        Return CType(objType, IPlugin)

    End Function

    ''' <summary>
    ''' Activates the plugin
    ''' </summary>
    ''' <param name="sPath">Path of the assembly</param>
    ''' <returns>reference to the plugin</returns>
    Public Function ActivatePlugin(ByVal sPath As String) As IPlugin

        '' Open DLL file.
        Dim PluginDLL As System.IO.FileInfo = New IO.FileInfo(sPath)

        '' Get the Assembly from the File.
        Dim objDLL As Assembly = AppDomain.CurrentDomain.Load(PluginDLL.Name.Replace(PluginDLL.Extension, ""))

        '' Check DLL file if it is valid and finds a plugin interface.
        Return ExamineAssembly(objDLL, "PluginAPI.IPlugin")

    End Function

    ''' <summary>
    ''' Examines the assembly for valid plugges 
    ''' </summary>
    Private Function ExamineAssembly(ByVal objDLL As Assembly, _
                    ByVal strInterface As String) As IPlugin

        ' GetTypes throws ReflectionTypeLoadException when any type fails to load, and the
        ' bare Throw passes it on with its stack trace intact.
        Try
            Dim objType As Type
            Dim objInterface As Type

            '' Find Namespace.ClassName of the plugin and assign them to objType.
            For Each objType In objDLL.GetTypes
                ' Only public, non-abstract types qualify, and the first match in GetTypes
                ' order wins, so any later plugin class in the same assembly is ignored.
                If objType.IsPublic = True Then

                    ' Is the class of type abstract 
                    If Not CBool((objType.Attributes And TypeAttributes.Abstract)) Then

                        '' Find interface name of the plugin.
                        objInterface = objType.GetInterface(strInterface, True)

                        ' The interface is matched by name, ignoring case, so the cast below
                        ' still throws if that interface comes from a different assembly.
                        If Not objInterface Is Nothing Then '' Interface exists.

                            ' CreateInstance needs a public parameterless constructor or
                            ' throws MissingMethodException.
                            Dim objInstObj As New Object

                            '' Creates an instance of the DLL.
                            objInstObj = objDLL.CreateInstance(objType.FullName)

                            '' Returns the instance of the DLL stored in an object.
                            Return CType(objInstObj, IPlugin)

                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            Throw
        End Try

        '' If NO interface name found throw an exception.
        MsgBox(objDLL.FullName + " is not a valid Aurora plug-in", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
        ' This is reached only when no type qualified, after the message box has shown in this
        ' domain.
        Throw New InvalidOperationException

    End Function

    ''' <summary>
    ''' Resolves an assembly in any of the plugin appdomains
    ''' </summary>
    ''' <param name="sender">The calling object</param>
    ''' <param name="args">The arguments for this event</param>
    ''' <returns>The assembly that needs to be resolved</returns>
    Public Function AssemblyResolve(ByVal sender As Object, _
                                    ByVal args As System.ResolveEventArgs) As System.Reflection.Assembly

        '//debug
        MsgBox("In plugin Appdomain " + args.Name)

        ' Nothing tells the runtime that this handler could not supply the assembly.
        Return Nothing

    End Function

End Class
