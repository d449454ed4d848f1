Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Input and output types may differ; each direction returns its result paired with a Log of the
''' conversion.
''' </summary>
Public Interface IFormatConverter(Of NativeInputT, NativeOutputT)
    '''<summary> Creates an Archive object to represent the given input object. </summary>
    Function ConvertFrom(fromNative As NativeInputT) As Pair(Of Archive, Log)
    '''<summary> Converts the given <see cref="Archive"></see> into an object of type <typeparamref name="NativeOutputT"></typeparamref>. </summary>
    Function ConvertTo(fromArchive As Archive) As Pair(Of NativeOutputT, Log)
End Interface
