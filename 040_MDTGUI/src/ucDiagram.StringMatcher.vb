Partial Public Class ucDiagram
    Inherits MDTUserControl

#Region "Local types"

    ''' <summary>
    ''' Интерфейс, производные реализации которого отвечают за выполнение поиска
    ''' совпадений входной строки с искомой строкой.
    ''' Возвращаемое значение: true, если входная строка найдена.
    ''' </summary>
    Private Interface IStringMatcher
        ''' <summary>
        ''' toSearch is the text searched in and toFind is the term; being Private, only
        ''' ucDiagram can implement or call this.
        ''' </summary>
        Function Matches(toSearch As String, toFind As String) As Boolean
    End Interface

#End Region


End Class
