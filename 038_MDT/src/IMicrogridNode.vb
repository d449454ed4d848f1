Imports Common
Imports Common.Logging

'''<summary>
'''A model for any MDT_AC object that contains power and belongs to a Microgrid.
'''</summary>
Public Interface IMicrogridNode
    Inherits ISiteNode
    Inherits IMicrogridEntity

    '''<summary>
    ''' Returns True if this object, by default, is a terminal (final endpoint of a chain), False otherwise.
    '''</summary>
    '''<remarks></remarks>
    ReadOnly Property IsTerminal As Boolean

    ReadOnly Property IsBlank As Boolean

    ''' <summary>
    ''' Returns a Log instead of a Boolean, so the reasons for refusing a connection by path can
    ''' be reported.
    ''' </summary>
    ReadOnly Property TestCanBeConnectedToByPath(other As IMicrogridNode) As Log

End Interface
