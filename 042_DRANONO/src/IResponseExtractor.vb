''' <summary>
''' Picks one <see cref="Response"/> out of a <see cref="ResponseSet"/>, for example the response of a
''' given constraint or performance measure.
''' </summary>
Public Interface IResponseExtractor

    ''' <summary>The response this extractor stands for in <paramref name="respSet"/>, or Nothing where the set holds none.</summary>
    Default ReadOnly Property Response(ByVal respSet As ResponseSet) As Response

End Interface

''' <summary>
''' Reduces a <see cref="ResponseSet"/> to one number, for example a transformed (fitness) response or
''' the cumulative violation, so that solutions can be ranked by it.
''' </summary>
Public Interface IResponseValueExtractor

    ''' <summary>The value this extractor stands for in <paramref name="respSet"/>.</summary>
    Default ReadOnly Property ResponseValue(ByVal respSet As ResponseSet) As Double

End Interface
