Imports Common.Events.UtilFuncs
Imports Common.Util

''' <summary>
''' Represents parameters about market. 
''' </summary>
Partial Public Class Market
    Inherits MSCEntity

#Region " Events "

#End Region

End Class
