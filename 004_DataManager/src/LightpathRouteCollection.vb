' Typed list of LightpathRoute hops built on CollectionBase, which stores each structure boxed in
' its inner List. Every member passes values straight to that list, so Remove, IndexOf and
' Contains match on LinkID and Fiber by value.
Imports System.Collections
<Serializable()> _
   Public Class LightpathRouteCollection
    Inherits CollectionBase
#Region "Methods"
    Sub Add(ByVal linkID As Integer, ByVal fiber As Integer)
        Dim number As LightpathRoute
        number.LinkID = linkID
        number.Fiber = fiber
        Add(number)
    End Sub
    Sub Add(ByVal path As LightpathRoute)
        List.Add(path)
    End Sub
    Function IndexOf(ByVal value As LightpathRoute) As Integer
        Return List.IndexOf(value)
    End Function
    Sub Insert(ByVal index As Integer, ByVal value As LightpathRoute)
        List.Insert(index, value)
    End Sub
    Sub Remove(ByVal value As LightpathRoute)
        List.Remove(value)
    End Sub
    Function Contains(ByVal value As LightpathRoute) As Boolean
        Return List.Contains(value)
    End Function


#End Region
#Region "Properties"
    Public Default Property Item(ByVal index As Integer) As LightpathRoute
        Get
            Dim result As Object = List(index)
            ' Returning Nothing from a structure property gives a LightpathRoute with LinkID and
            ' Fiber both zero, not a null reference.
            If result Is Nothing Then Return Nothing
            Return CType(result, LightpathRoute)
        End Get
        Set(ByVal Value As LightpathRoute)
            List(index) = Value
        End Set
    End Property
#End Region
End Class
