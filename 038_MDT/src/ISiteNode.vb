''' <summary>
''' A node of a site's networks (electrical or water): a site entity with a location and a minimum
''' number of connections.
''' </summary>
Public Interface ISiteNode
    Inherits INode, ISiteEntity

End Interface
