''' <summary>
''' Created by Form1 in a temporary AppDomain, so that reading an assembly's version does not load
''' that assembly into the updater's own domain.
''' </summary>
Public Class RemoteVersionFinder
    Inherits MarshalByRefObject

    Public Function FindVersion(ByVal path As String) As Version
        Return Reflection.AssemblyName.GetAssemblyName(path).Version
    End Function
End Class
