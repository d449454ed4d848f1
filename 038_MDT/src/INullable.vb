Imports Common

''' <summary>
''' Interface for a Null-able MDT_AC object
''' </summary>
''' <remarks>An interface should implement this class in order for it to also allow implementations to become null and then booster-shoted, or to say that they cannot be made null and booster-shotted </remarks>
Public Interface INullable

    ''' <summary>
    ''' Enum describing an object's nullability status:
    ''' IsNull: The inheriting object is null and, therefore, immutable.
    ''' CanBeNull: The inheriting object is mutable and can be made null, by setting its IsNull property to true.
    ''' CannotBeNull: The inheriting object is mutable but cannot be made null.
    ''' </summary>
    ''' <remarks></remarks>
    Enum NullStatusEnum
        ''' <summary>
        ''' IsNull is the zero value, so an unassigned NullStatusEnum reads as IsNull.
        ''' </summary>
        IsNull = 0
        CanBeNull = 1
        CannotBeNull = 2
    End Enum

    ''' <summary>
    ''' Returns True if the inheriting object is Null, False otherwise.
    ''' </summary>
    ReadOnly Property IsNull() As Boolean

    ''' <summary>
    ''' Returns True if the inheriting object can be made Null, False otherwise.
    ''' </summary>
    ReadOnly Property CanBeNull() As Boolean

    ''' <summary>
    ''' Returns the nullability status of an object.
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property NullStatus() As NullStatusEnum

End Interface
