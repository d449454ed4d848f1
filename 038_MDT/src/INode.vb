Imports Common
Imports Common.Units.Simple

'''<summary>
'''A model for any MDT_AC object that is connected via edges to other objects (nodes)in a graph.
'''</summary>
'''<remarks>
''' Note - all implementations of this interface should have a "Terminal" version that implements IsTerminal = True
''' </remarks>
Public Interface INode
    Inherits INullable
    Inherits ILocated

    ''' <summary>
    ''' The fewest edges this node needs. No setter is declared here.
    ''' </summary>
    ReadOnly Property MinConnections As Integer

End Interface
