''' <summary>
''' Declares the interface that any external plugin must implement and Aurora
''' expects to communicate through.
''' </summary>
Public Interface IPlugin

    ''' <summary>
    ''' Receives the host interface the plugin uses to reach matrices, algorithms and menus.
    ''' </summary>
    Sub InitializePlugin(ByVal Aurora As IAurora)
    Sub Menu_Click(ByVal index As Integer)

End Interface
