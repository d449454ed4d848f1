Imports Common

''' <summary>
''' A model for any object that is a node within a network and contains water
''' </summary>
Public Interface IWaterNode
    Inherits ISiteNode
    Inherits IWaterEntity

    ''' <summary>
    ''' Declared here as well as on IMicrogridNode. The two interfaces are not related by
    ''' inheritance.
    ''' </summary>
    ReadOnly Property IsTerminal As Boolean

    ReadOnly Property IsBlank As Boolean

End Interface
