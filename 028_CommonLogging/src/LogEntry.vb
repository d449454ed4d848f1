Imports System.Drawing
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Reflection


''' <summary>
''' Arugment for events raised relating to log entries
''' </summary>
<Serializable>
Public Class LogEntryEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Entry being added, about to be added or which was added
    ''' </summary>
    Public ReadOnly Property Entry As LogEntry

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="ent">An added, newly created or to be added or modified log entry</param>
    Public Sub New(Optional ent As LogEntry = Nothing)
        ' The entry may be Nothing.
        _Entry = ent
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">The argument to copy</param>
    Public Sub New(copy As LogEntryEventArgs)
        ' The copy refers to the same entry object as the original.
        _Entry = copy.Entry
    End Sub

End Class

''' <summary>
''' An event argument capturing an icon change along with the new and old icon
''' </summary>
Public Class ModifiedIconEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Old icon (replaced)
    ''' </summary>
    Public ReadOnly Property OldIcon As Icon
    ''' <summary>
    ''' Newly set icon
    ''' </summary>
    Public ReadOnly Property NewIcon As Icon

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="oldIcon">The old (to-be-replaced) icon</param>
    ''' <param name="newIcon">The new icon which replaced the old</param>
    Public Sub New(Optional oldIcon As Icon = Nothing, Optional newIcon As Icon = Nothing)
        _OldIcon = oldIcon
        _NewIcon = newIcon
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">The argument to copy</param>
    Public Sub New(copy As ModifiedIconEventArgs)
        _OldIcon = copy.OldIcon
        _NewIcon = copy.NewIcon
    End Sub
End Class


''' <summary>
''' Single entry of a given log.  The basic distinct item in a log being a [Log] or [LogList], a log entry is orignially associated with a specific category, as well as corresponding icon/image.
''' </summary>
<Serializable>
Public Class LogEntry

#Region "Collections"

#Region "Default Category Arrays"
    ' Default Category Array
    <NonSerialized>
    Private Shared ReadOnly CATS As List(Of LogCategories)
    ''' <summary>
    ''' VB runs shared field initializers before the body of Shared Sub New. This entry is
    ''' therefore built while ICON_MAP and IMG_MAP are still Nothing. That works only because
    ''' the constructors just assign fields and never read the maps.
    ''' </summary>
    <NonSerialized>
    Public Shared ReadOnly NULL_ENTRY As LogEntry = New NullLogEntry()
#End Region

#Region "Default Icon Array"
    ' Default Icon Array
    <NonSerialized>
    Private Shared ReadOnly ICON_MAP As List(Of Icon)
#End Region
#End Region

#Region "Static Methods"
    '    <summary>
    '        A icon corresponding to a given category.
    '    </summary>
    '    <param name="ofCat">Category to get the corresponding icon from</param>
    '    <value>A [Icon] that is associated with a [LogCategories] value and corresponds,
    '      contextually, to the type of log entry it might be assigned to.
    '    </value>
    Public Shared Property Icon(ofCat As LogCategories) As Icon
        Get
            ' The category's numeric value is used as a list index, so the categories must run
            ' densely from 0 with no gaps, and the shared list must keep the same order. A
            ' value of 11 or more is past the 11 entries and throws
            ' ArgumentOutOfRangeException.
            Return ICON_MAP(CType(ofCat, Byte))
        End Get
        Set(value As Icon)
            ICON_MAP(CType(ofCat, Byte)) = value
            IMG_MAP(CType(ofCat, Byte)) = If(value Is Nothing, Nothing, ToImage(value, 16, 16))
        End Set
    End Property

    '    <summary>
    '        An image corresponding to a given category.
    '    </summary>
    '    <param name="ofCat">Category to get the corresponding icon image from</param>
    '    <value>A [Bitmap] that is associated with a [LogCategories] value and corresponds,
    '      contextually, to the type of log entry it might be assigned to.
    '    </value>
    Public Shared ReadOnly Property IconImage(ofCat As LogCategories, Optional width As Integer = 16, Optional height As Integer = 16) As Bitmap
        Get
            Return ResizeImage(IMG_MAP(CType(ofCat, Byte)), width, height)
        End Get
    End Property

    Public Shared ReadOnly Property IconImage(ofCat As LogCategories, sze As Size) As Bitmap
        Get
            Return ResizeImage(IMG_MAP(CType(ofCat, Byte)), sze.Width, sze.Height)
        End Get
    End Property
#End Region

    ' Default Icon Array
    <NonSerialized>
    Private Shared ReadOnly IMG_MAP As List(Of Bitmap)

#Region "Member Variables"

    ' LogEntry message itself is the meat of the entry for it's major actual reporting capabilities across applications
    Private _Category As LogCategories
    Private _Message As String
    Private _Tag As Object
    Private _UserData As Object
    Private _ico As Icon
    <NonSerialized>
    Private _img As Bitmap
#End Region

#Region "Properties"

    ''' <summary>
    ''' Reporting [LogCategories] for the log entry
    ''' </summary>
    Public ReadOnly Property Category As LogCategories
        Get
            Return _Category
        End Get
    End Property

    ''' <summary>
    ''' The reported message or detailed information about a log entry
    ''' </summary>
    Public Property Message As String
        Get
            Return _Message
        End Get
        Set(value As String)
            _Message = value
        End Set
    End Property

    ''' <summary>
    ''' An object which comes from the circumstance 'around'
    ''' a log entry's message and more or less 'tags' it off as
    ''' a particular type of error... with an associtated meaning
    ''' of the error (or some lookup information).  In this manner
    ''' identical error messages given different tag values can
    ''' provide very different classification types so one
    ''' can easily list a group of them without reporting
    ''' an identical message many times because it occurs in
    ''' many places around the application.
    ''' </summary>
    ''' <remarks>
    ''' The important aspect is that the _Tag
    ''' can be distinctly identified by the application and
    ''' a finite list or set of error types can be associated
    ''' with (or identified by) a finite set of tags.
    ''' </remarks>
    Public Property Tag As Object
        Get
            Return _Tag
        End Get
        Set(value As Object)
            _Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Arbitrary user (hence the name) data associated with each
    ''' log entry.  Generally, this should be 'lightweight' data 
    ''' if any at all.  Extraneous abuse of user data will cause
    ''' bloat and memory overhead that could result in serious
    ''' performance loss and should be carefully considered before
    ''' being used.
    ''' </summary>
    Public Property UserData As Object
        Get
            Return _UserData
        End Get
        Set(value As Object)
            _UserData = value
        End Set
    End Property

    ''' <summary>
    ''' A static list of log entry categories
    ''' </summary>
    Public Shared ReadOnly Property Categories As IReadOnlyList(Of LogCategories)
        Get
            Return CATS
        End Get
    End Property

    ''' <summary>
    ''' An icon for a [LogEntry].
    ''' </summary>
    Public Overridable Property Icon As Icon
        Get
            ' With no icon of its own, the entry reads the shared map on every access. A later
            ' change through the shared Icon(ofCat) setter therefore shows up in existing
            ' entries.
            Return If(_ico Is Nothing, ICON_MAP(CType(Category, Byte)), _ico)
        End Get
        Set(value As Icon)
            ' Every icon change drops the cached bitmap so the image can never show an older
            ' icon. Setting Nothing leaves _img empty, which makes IconImage fall back to the
            ' category bitmap.
            _ico = value
            _img = Nothing
            If _ico IsNot Nothing Then
                _img = ToImage(_ico, 16, 16)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets a 16 by 16 [Bitmap] instance describing the [LogEntry] 
    ''' category as sourced from the internal library of icons.  
    ''' This property doesn't set/reset the icon and just returns
    ''' the already created image.
    ''' </summary>
    ''' <value>A [Bitmap] containing the current 16x16 icon for the log entry.</value>
    Public ReadOnly Property IconImage As Bitmap
        Get
            ' _img is NonSerialized, and the constructors set _ico without building _img. A
            ' deserialized or newly built entry with its own icon therefore arrives here with
            ' _img Nothing, and the last branch rebuilds and caches it on first use.
            If _img IsNot Nothing Then
                Return _img
            ElseIf _ico Is Nothing Then
                Return IMG_MAP(CType(Category, Byte))
            Else
                _img = ToImage(Icon, 16, 16)
                Return _img
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets a size customized [Bitmap] instance for the log entries category from
    ''' the static library of bitmaps.  This property doesn't set/reset the icon and
    ''' just returns the already created image at the size given.
    ''' </summary>
    ''' <param name="width">Desired width of the icon.</param>
    ''' <param name="height">Desired height of the icon.</param>
    ''' <value>A customized [Bitmap] containing the current icon for the log entry.</value>
    Public ReadOnly Property IconImage(width As Integer, height As Integer) As Bitmap
        Get
            ' A 16x16 request goes through the cached path instead of building a new bitmap.
            If width = 16 AndAlso height = 16 Then Return IconImage()
            If _img IsNot Nothing Then
                ' The cached 16x16 bitmap is scaled up or down, not the original icon.
                Return ResizeImage(_img, width, height)
            ElseIf _ico Is Nothing Then
                Return ResizeImage(IMG_MAP(CType(Category, Byte)), width, height)
            Else
                Return ToImage(_ico, width, height)
            End If
        End Get
    End Property

#End Region

#Region "Interface Implementations"

    ''' <summary>
    ''' Prints a log entry to the console showing the prefixed text of the entry (Category) and the LogEntry.Message by default
    ''' </summary>
    ''' <returns>A ToString() implementation of the class</returns>
    Public Overrides Function ToString() As String
        Return String.Concat(Category.ToString(), ": ", Message)
    End Function

    Public Overridable Overloads Function ToString(includeTags As Boolean) As String
        Dim tgs As String = ""
        ' The tag goes between the category and the message. For example, category Error, tag
        ' 42 and message "Disk full" give "Error: 42: Disk full". With no tag the result is
        ' "Error: Disk full", the same as ToString().
        If includeTags Then tgs = If(Tag Is Nothing, "", " " & Tag.ToString & ":")
        Return String.Concat(Category.ToString(), ":", tgs, " ", Message)
    End Function

    Public Overridable Function Clone() As LogEntry
        ' The copy shares the Tag, UserData and icon references with this entry. Its image
        ' cache starts empty and is rebuilt on demand.
        Return New LogEntry(Me)
    End Function

#End Region

    Public ReadOnly Property IsError As Boolean
        Get
            Return Category = LogCategories.Critical OrElse Category = LogCategories.Error
        End Get
    End Property

    Public Overridable ReadOnly Property IsNull As Boolean
        Get
            Return False
        End Get
    End Property

    <Serializable>
    Private Class NullLogEntry
        Inherits LogEntry

        ''' <summary>
        ''' Assignments are ignored, so the shared NULL_ENTRY keeps its blank icon whatever
        ''' callers do.
        ''' </summary>
        Public Overrides Property Icon As Icon
            Get
                Return MyBase.Icon
            End Get
            Set(value As Icon)
                ' do nothing, is null icon
            End Set
        End Property


        Public Overrides Function ToString() As String
            Return String.Empty
        End Function


        Public Overrides ReadOnly Property IsNull As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function Clone() As LogEntry
            ' The copy stays a NullLogEntry, so IsNull is still True on clones.
            Return New NullLogEntry(Me)
        End Function

        Public Sub New()
            ' The null entry uses the category whose numeric value is 0, a blank icon and the
            ' tag "NULL". Its message is Nothing, which is why ToString is overridden.
            MyBase.New(CType(0, LogCategories), Nothing, My.Resources.Blank16x16, "NULL", Nothing)
        End Sub

        Public Sub New(copy As NullLogEntry)
            MyBase.New(copy)
        End Sub

    End Class

    ''' <summary>
    ''' Takes an icon and converts it to a bitmap image particularly to a width/height.
    ''' </summary>
    ''' <param name="ico">Icon to convert</param>
    ''' <param name="width">Width of the resulting image</param>
    ''' <param name="height">Height of the resulting image</param>
    ''' <returns>An value identically equivalent to an icon but as a bitmap and scaled appropraitely</returns>
    Private Shared Function ToImage(ico As Icon, width As Integer, height As Integer) As Bitmap
        ' When the size already matches, the icon's own bitmap is used without scaling.
        If ico.Height = height AndAlso ico.Width = width Then Return ico.ToBitmap()
        Dim img As New Bitmap(width, height)
        Using g = Graphics.FromImage(img), src = ico.ToBitmap()
            g.DrawImage(src, 0, 0, width, height)
        End Using
        Return img
    End Function


    Private Shared Function ResizeImage(img As Bitmap, width As Integer, height As Integer) As Bitmap
        ' When the size already matches, the same instance is returned, not a copy. Callers
        ' asking for a 16x16 category image get the shared IMG_MAP bitmap, and disposing it or
        ' drawing on it affects every entry that falls back to it.
        If img.Height = height AndAlso img.Width = width Then Return img
        Dim scl As New Bitmap(width, height)
        Using g = Graphics.FromImage(scl)
            g.DrawImage(img, 0, 0, width, height)
        End Using
        Return scl
    End Function

    Shared Sub New()
        Dim vals As Array = System.Enum.GetValues(GetType(LogCategories))
        ' Enum.GetValues returns values in ascending numeric order. After the reverse,
        ' Categories lists the highest value first and 0 last.
        Array.Reverse(vals)
        CATS = New List(Of LogCategories)(vals.Length)

        ' Both this loop and the map lookups convert each category to Byte, so every
        ' LogCategories value must fit in a Byte.
        For Each nextCatNum As Byte In vals
            Dim nextCat As LogCategories = nextCatNum
            CATS.Add(nextCat)
        Next

#Region "Fill Default Icon Maps"
        ' The order here must follow the numeric order of LogCategories, because lookups index
        ' this list by the category's value. For example, category value 0 picks the first
        ' icon in this list.
        ICON_MAP = New List(Of Icon)(vals.Length) From {
            My.Resources.task16x16,
            My.Resources.verbose16x16,
            My.Resources.resume16x16,
            My.Resources.suspend16x16,
            My.Resources.stop16x16,
            My.Resources.start16x16,
            My.Resources.info16x16,
            My.Resources.recommendation16x16,
            My.Resources.warning16x16,
            My.Resources.error16x16,
            My.Resources.critical16x16
        }
        ' This list runs parallel to ICON_MAP in the same order. The 16x16 bitmaps are built
        ' once here, so IconImage for an entry with no icon of its own never converts
        ' anything.
        IMG_MAP = New List(Of Bitmap)(vals.Length) From {
            ToImage(My.Resources.task16x16, 16, 16),
            ToImage(My.Resources.verbose16x16, 16, 16),
            ToImage(My.Resources.resume16x16, 16, 16),
            ToImage(My.Resources.suspend16x16, 16, 16),
            ToImage(My.Resources.stop16x16, 16, 16),
            ToImage(My.Resources.start16x16, 16, 16),
            ToImage(My.Resources.info16x16, 16, 16),
            ToImage(My.Resources.recommendation16x16, 16, 16),
            ToImage(My.Resources.warning16x16, 16, 16),
            ToImage(My.Resources.error16x16, 16, 16),
            ToImage(My.Resources.critical16x16, 16, 16)
        }
#End Region
    End Sub

    ''' <summary>
    ''' Constructor that just takes a category and log message
    ''' </summary>
    ''' <param name="cat">Category of log entry</param>
    ''' <param name="msg">Log message</param>
    Public Sub New(cat As LogCategories, msg As String)
        ' The icon field is set directly, bypassing the Icon setter, so no bitmap is built
        ' until IconImage is read.
        Me.Message = msg
        _Category = cat
        _Tag = Nothing
        UserData = Nothing
        _ico = Nothing
    End Sub


    ''' <summary>
    ''' Constructor that just takes a category and log message and assigns a tag
    ''' </summary>
    ''' <param name="cat">Category of log entry</param>
    ''' <param name="msg">Log message</param>
    ''' <param name="tag">Tag for the log entry</param>
    Public Sub New(cat As LogCategories, msg As String, tag As Object)
        Me.Message = msg
        _Category = cat
        Me.Tag = tag
        UserData = Nothing
        _ico = Nothing
    End Sub

    ''' <summary>
    ''' Constructor that allows overriding above (refering to returning a unique icon for a given message, if extended - this shows existing icons override any unique icons)
    ''' </summary>
    ''' <param name="cat">Category for the log entry (next argument)</param>
    ''' <param name="msg">Message for the log entry</param>
    ''' <param name="ico">Icon for the log entry</param>
    ''' <param name="tag">Tag for the log entry (full tag arugment)</param>
    Public Sub New(cat As LogCategories, msg As String, ico As Icon, Optional tag As Object = Nothing, Optional userData As Object = Nothing)
        Me.Message = msg
        _Category = cat
        Me.UserData = userData
        ' As in the other constructors, _img stays Nothing here; IconImage builds it lazily
        ' from this icon.
        Me._ico = ico
        Me.Tag = tag
    End Sub

    Public Sub New(copy As LogEntry)
        Me.Message = copy.Message
        _Category = copy.Category
        Me.UserData = copy.UserData
        Me._ico = copy._ico
        Me.Tag = copy.Tag
    End Sub

End Class

'Log Entry Manager is a structure designed to work with a specific type of LogEntryRegistry
'    such that LogEntries from that Registry are constructed in a correctly overed
'    manor.  Irregular errors reported in regards to specific internal-tags will be 
'    shown in which an internal tage is provided but not reported/registered in the
'    corresponding registry.
'
'    All of the below functions used for Adding items to a registry create a new set of
'    LogEntries that will initialize the registry in a regular method.  Once a registry
'    is initialized, this manager only folds in new entries (if any) do to to registry
'    redundancy controls built into the LogEntryRegistry structures.
Public Class LogEntryManager(Of IIDT)
    Dim _tagMap As New Dictionary(Of IIDT, LogEntryPrototype)(10)
    ''' <summary>
    ''' The capacity is the number of categories, which is the most keys this map can hold.
    ''' </summary>
    Dim _catMap As New Dictionary(Of LogCategories, HashSet(Of IIDT))(System.Enum.GetValues(GetType(LogCategories)).Length)
    Dim _entType As Type = Nothing
    Dim _allowReRegister As Boolean = False
    ''' <summary>
    ''' This holds hash codes of registries already given all entries. It stays Nothing until
    ''' the first full registration made while re-registering is off.
    ''' </summary>
    Dim _usedRegs As HashSet(Of Integer) = Nothing

    '    Determines whether or not an EntryManager will assume it is always in 'uninit' mode
    '    each time it is 'registered' with a given registry... REGARDLESS of if it has
    '    already been registered with that registry.  Typically, this value should remain
    '    FALSE unless there are reasons identical LogEntryRegistry items (by class/instance
    '    reference) are to be registered for a given manifest item.
    Public Property AllowReRegistering As Boolean
        Get
            Return _allowReRegister
        End Get
        Set(value As Boolean)
            ' Turning re-registering on leaves the old set in place, but it is ignored because
            ' every check requires re-registering to be off. Turning it off discards the set,
            ' so registries used earlier are accepted one more time.
            If value = _allowReRegister Then Return
            _allowReRegister = value
            If Not value Then
                _usedRegs = Nothing
            End If
        End Set
    End Property

    '    Gets or sets the log entry prototype corresponding to a given internal ID.
    Public Property Prototype(internalID As IIDT) As LogEntryPrototype
        Get
            Dim lep As LogEntryPrototype = Nothing
            _tagMap.TryGetValue(internalID, lep)
            Return lep
        End Get
        Set(value As LogEntryPrototype)
            ' Dictionary.Add throws ArgumentException if the ID is already mapped, so a
            ' prototype cannot be replaced through this setter. The value must not be Nothing,
            ' because its Category is read after the Add has already stored it.
            _tagMap.Add(internalID, value)
            AddToCatMap(value.Category, internalID)
        End Set
    End Property

    '    Gets an iterable list of all search keys and log prototypes in the manager.
    Public ReadOnly Property AllEntries As IEnumerable(Of KeyValuePair(Of IIDT, LogEntryPrototype))
        Get
            ' This returns the live dictionary, not a snapshot.
            Return _tagMap
        End Get
    End Property

    '    Gets a list of all IIDT IDs currently mapped
    Public ReadOnly Property AllIDs As IReadOnlyCollection(Of IIDT)
        Get
            Return _tagMap.ReadOnlyKeys
        End Get
    End Property

    '    Gets a list of all LogEntryPrototype items currently mapped
    Public ReadOnly Property AllPrototypes As IReadOnlyCollection(Of LogEntryPrototype)
        Get
            Return _tagMap.ReadOnlyValues
        End Get
    End Property

    '    If asserted, this value is the type of system to which only log entry
    '    registries (of the same entity type) will be accepted for registering
    '    Even if not being explicitly asserted, there is an internal assertion
    '    which states that no other entity type can be registered with the 
    '    LogEntryManager.
    '
    '    Note this value cannot be set and provides a convheintt eay to verify
    '    a generic EntryRegistry instance is of the correct type (an assertion
    '    is performed on the internal entity type vs. the type given before
    '    registering and erros if class type does not match.
    '
    '    This has value for adding handler to/from a given log entry manager
    Public ReadOnly Property EntityType As Type
        Get
            Return _entType
        End Get
    End Property


    '    Allows construction of a LogEntry from the manager given an internalID.
    Public Function CreateEntry(internalID As IIDT, ParamArray tmplArgs As Object()) As LogEntry
        Dim ent As LogEntryPrototype = GetPrototype(internalID)
        ' An unmapped ID yields Nothing rather than an exception.
        If ent Is Nothing Then Return Nothing
        Return ent.CreateEntry(tmplArgs)
    End Function

    '    Allows construction of a LogEntry from the manager given an internalID providing user data
    Public Function CreateEntry(internalID As IIDT, userDat As LogEntryUserData, ParamArray tmplArgs As Object()) As LogEntry
        Dim ent As LogEntryPrototype = GetPrototype(internalID)
        If ent Is Nothing Then Return Nothing
        Dim u = ent.CreateEntry(tmplArgs)
        ' The prototype's CreateEntry never sets UserData, so it is set here after creation.
        u.UserData = userDat
        Return u
    End Function

    '    Gets the log entry prototype mapped to a given internal ID, or Nothing if none is mapped.
    Public Function GetPrototype(internalID As IIDT) As LogEntryPrototype
        ' Lookup only; an unknown ID is never added.
        Return GetPrototype(internalID, False)
    End Function


    '    Creates a DENSELY packed Dictionary of all possible errors that could potentially
    '    be registered, split up and sorted by the types of errors which could be found therein
    '    for any given entry.
    '
    '    The result of this structure is to provide a list of all entries that could potentially
    '    positively be associated with any registry encorporating this error entry set.
    Public ReadOnly Property PossibleEntryIDs As IReadOnlyDictionary(Of LogCategories, IReadOnlyCollection(Of IIDT))
        Get
            ' This is a view over the live category map, so later prototype additions appear
            ' in it. Categories with no prototypes are absent, not mapped to empty sets.
            Return New DictionaryBaseView(Of LogCategories, HashSet(Of IIDT), IReadOnlyCollection(Of IIDT))(_catMap)
        End Get
    End Property


    '''    <summary>
    '''        Registers all entries into the given LogEntryManifest 'into' of the given manger's IID of 'imf'.
    '''        No items are registered with the manifest unless items come from the exact manger associated
    '''        with the manifest tag.  This can be used specifically to modify the tag-Tag value of the 
    '''        items in the given entry registry.
    '''    </summary>
    '''    <param name="into">LogEntryRegistry to register entry into</param>
    Public Sub RegisterAllEntries(Of TagT)(into As LogEntryRegistry(Of IIDT, TagT))
        ' Registries are recognised by hash code, not by reference. Two registries with equal
        ' hash codes count as the same one, and a registry whose hash code changes is treated
        ' as new.
        If Not _allowReRegister AndAlso _usedRegs IsNot Nothing AndAlso _usedRegs.Contains(into.GetHashCode()) Then Return
        For Each lep In _tagMap
            RegisterEntry(lep.Key, lep.Value, into)
        Next
        ' The registry is recorded only after the loop has finished. If registration throws
        ' partway through, the registry is not marked and a later call tries all entries
        ' again.
        If Not _allowReRegister Then
            If _usedRegs Is Nothing Then _usedRegs = New HashSet(Of Integer)(20)
            _usedRegs.Add(into.GetHashCode())
        End If
    End Sub


    '''    <summary>
    '''        Registers an EntryIdentifier into the given manifest given a internal ID representation of identifier.
    '''    </summary>
    '''    <param name="internalID">Corresponding entry identifier value of the EntryIdentifier as defined in the template/class problem domain of this class instance.</param>
    '''    <param name="into">LogEntryRegistry to register entry into</param>
    Public Function RegisterEntry(Of TagT)(internalID As IIDT, into As LogEntryRegistry(Of IIDT, TagT)) As LogEntryPrototype
        Dim lep = GetPrototype(internalID)
        ' Even when the registry is skipped, the prototype is still returned, and it may be
        ' Nothing for an unknown ID. These single-entry overloads never add the registry to
        ' _usedRegs, so a later RegisterAllEntries still registers everything.
        If Not _allowReRegister AndAlso _usedRegs IsNot Nothing AndAlso _usedRegs.Contains(into.GetHashCode()) Then Return lep
        RegisterEntry(internalID, lep, into)
        Return lep
    End Function

    '''    <summary>
    '''        Registers an EntryIdentifier into the given manifest given a internal ID representation of identifier.
    '''    </summary>
    '''    <param name="internalID">Corresponding entry identifier value of the EntryIdentifier as defined in the template/class problem domain of this class instance.</param>
    '''    <param name="tag">Tag to register with the entry (before registration)</param>
    '''    <param name="into">LogEntryRegistry to register entry into</param>
    Public Function RegisterEntry(Of TagT)(internalID As IIDT, tag As TagT, into As LogEntryRegistry(Of IIDT, TagT)) As LogEntryPrototype
        Dim lep = GetPrototype(internalID)
        If Not _allowReRegister AndAlso _usedRegs IsNot Nothing AndAlso _usedRegs.Contains(into.GetHashCode()) Then Return lep
        RegisterEntry(internalID, lep, tag, into)
        Return lep
    End Function

    '''    <summary>
    '''        Calls an error entries 'IsTaboo' function for a given log entry by converting
    '''        an internal ID into an error ID to provide the parameters of the error in question.
    '''
    '''        '    NOTE: If registering an error to a log [errLog], it is suggested to call the similarly
    '''        named [AddErrorIf(CoreIIDT, ErrorLog, ErrorRegistryLookup)] instance function to
    '''        assure consistency with respect to text formatting and other built in error manager
    '''        operations.
    '''    </summary>
    '''    <param name="internalID">Internal ID of the error</param>
    '''    <param name="in">Registry to check which errors are marked as taboo with respect to</param>
    '''    <returns>Boolean value indicating if the error for the given ID's 'issuer' is 'taboo'</returns>
    Public Function IsTaboo(Of TagT)(internalID As IIDT, [in] As LogEntryRegistry(Of IIDT, TagT)) As Boolean
        ' The manager's own entity type is always passed first, so the registry judges the ID
        ' within this manager's type space.
        Return [in].IsTaboo(_entType, internalID)
    End Function

    '''    <summary>
    '''        Calls an error entries 'IsTaboo' function for a given log entry by converting
    '''        an internal ID into an error ID to provide the parameters of the error in question.
    '''
    '''        '    NOTE: If registering an error to a log [errLog], it is suggested to call the similarly
    '''        named [AddErrorIf(CoreIIDT, ErrorLog, ErrorRegistryLookup)] instance function to
    '''        assure consistency with respect to text formatting and other built in error manager
    '''        operations.
    '''    </summary>
    '''    <param name="internalID">Internal ID of the error</param>
    '''    <param name="in">Registry to check which errors are marked as taboo with respect to</param>
    '''    <returns>Boolean value indicating if the error for the given ID's 'issuer' is 'taboo'</returns>
    Public Function IsTaboo(Of TagT)(internalID As IIDT, entity As Object, [in] As LogEntryRegistry(Of IIDT, TagT)) As Boolean
        Return [in].IsTaboo(_entType, internalID, entity)
    End Function

    '''    <summary>
    '''        Calls an error entries 'IsTaboo' function for a given log entry by converting
    '''        an internal ID into an error ID to provide the parameters of the error in question.
    '''
    '''    </summary>
    '''    <param name="internalID">Internal ID of the error</param>
    '''    <param name="in">Registry to check which errors are marked as taboo with respect to</param>
    '''    <returns>Boolean value indicating if the error for the given ID's 'issuer' is 'taboo'</returns>
    Public Function IsTaboo(Of TagT)(internalID As IIDT, entTpe As Type, [in] As LogEntryRegistry(Of IIDT, TagT)) As Boolean
        Return [in].IsTaboo(_entType, internalID, entTpe)
    End Function

    '''    <summary>
    '''        Calls an error entries 'IsTaboo' function for a given log entry by converting
    '''        an internal ID into an error ID to provide the parameters of the error in question.
    '''
    '''    </summary>
    '''    <param name="internalID">Internal ID of the error</param>
    '''    <param name="in">Registry to check which errors are marked as taboo with respect to</param>
    '''    <returns>Boolean value indicating if the error for the given ID's 'issuer' is 'taboo'</returns>
    Public Function IsTaboo(Of TagT)(internalID As IIDT, leud As LogEntryUserData, [in] As LogEntryRegistry(Of IIDT, TagT)) As Boolean
        Return [in].IsTaboo(_entType, internalID, leud)
    End Function

    '''    <summary>
    '''        Creates a new LogEntry and adds it to a given log in a single procedural
    '''        call given the appropriate context entry manager's internal ID value.
    '''
    '''        '    NOTE: If registering an error to a log [errLog], it is suggested to call the similarly
    '''        named [AddErrorIf(CoreIIDT, ErrorLog, ErrorRegistryLookup)] instance function to
    '''        assure consistency with respect to text formatting and other built in error manager
    '''        operations.
    '''    </summary>
    '''    <param name="internalID">Internal ID value of a log entry generation prototype mapped by the log entry manager</param>
    '''    <param name="errLog">Log to add the created entry into</param>
    '''    <param name="entTmplArgs">arguments to use to with string.format to format/bind the 'template' form of the message to it's final error form</param>
    Public Overridable Function AddEntryIf(Of TagT)(internalID As IIDT, errLog As Log, [in] As LogEntryRegistry(Of IIDT, TagT), ParamArray entTmplArgs() As Object) As LogEntry
        Dim ent As LogEntry = CreateEntryIf(internalID, [in], entTmplArgs)
        ' When creation yields Nothing, the log is left untouched and Nothing is returned.
        Return If(ent Is Nothing, Nothing, errLog.AddEntry(ent))
    End Function

    '''    <summary>
    '''        Creates a new LogEntry and adds it to a given log in a single procedural
    '''        call given the appropriate context entry manager's ID value and a given
    '''           entity.
    '''
    '''        '    NOTE: If registering an error to a log [errLog], it is suggested to call the similarly
    '''        named [AddErrorIf(CoreIIDT, ErrorLog, ErrorRegistryLookup)] instance function to
    '''        assure consistency with respect to text formatting and other built in error manager
    '''        operations.
    '''    </summary>
    '''    <param name="internalID">Error type value of the error associated with the corresponding template/IID space associated with BaseApp template set identified by the CoreTag</param>
    '''    <param name="errLog">Log to add the created entry into</param>
    '''    <param name="forEnt">Entity to create the log entry 'for' (to add witht the namme and timestamp).  If the entity can be cast as a [GUIComponent] the 'Name' property is used, otherwise, a reflection based 'find-name' approach is used</param>
    '''    <param name="entTmplArgs">arguments to use to with string.format to format/bind the 'template' form of the message to it's final error form</param>
    Public Overridable Function AddEntryIf(Of TagT)(internalID As IIDT, errLog As Log, forEnt As Object, [in] As LogEntryRegistry(Of IIDT, TagT), ParamArray entTmplArgs() As Object) As LogEntry
        Dim ent As LogEntry = CreateEntryIf(internalID, forEnt, [in], entTmplArgs)
        Return If(ent Is Nothing, Nothing, errLog.AddEntry(ent))
    End Function

    '''    <summary>
    '''        Creates a new LogEntry and adds it to a given log in a single procedural
    '''        call given the appropriate context entry manager's ID value and a given
    '''           entity.
    '''
    '''        '    NOTE: If registering an error to a log [errLog], it is suggested to call the similarly
    '''        named [AddErrorIf(CoreIIDT, ErrorLog, ErrorRegistryLookup)] instance function to
    '''        assure consistency with respect to text formatting and other built in error manager
    '''        operations.
    '''    </summary>
    '''    <param name="internalID">Error type value of the error associated with the corresponding template/IID space associated with BaseApp template set identified by the CoreTag</param>
    '''    <param name="errLog">Log to add the created entry into</param>
    '''    <param name="forEntTpe">Type of a entity to create the log entry 'for' (to add witht the namme and timestamp).  If the entity can be cast as a [GUIComponent] the 'Name' property is used, otherwise, a reflection based 'find-name' approach is used</param>
    '''    <param name="entTmplArgs">arguments to use to with string.format to format/bind the 'template' form of the message to it's final error form</param>
    Public Overridable Function AddEntryIf(Of TagT)(internalID As IIDT, errLog As Log, forEntTpe As Type, [in] As LogEntryRegistry(Of IIDT, TagT), ParamArray entTmplArgs() As Object) As LogEntry
        Dim ent As LogEntry = CreateEntryIf(internalID, forEntTpe, [in], entTmplArgs)
        Return If(ent Is Nothing, Nothing, errLog.AddEntry(ent))
    End Function

    '''    <summary>
    '''        Creates a new LogEntry and adds it to a given log in a single procedural
    '''        call given the appropriate context entry manager's ID value and a given
    '''           entity.
    '''
    '''        '    NOTE: If registering an error to a log [errLog], it is suggested to call the similarly
    '''        named [AddErrorIf(CoreIIDT, ErrorLog, ErrorRegistryLookup)] instance function to
    '''        assure consistency with respect to text formatting and other built in error manager
    '''        operations.
    '''    </summary>
    '''    <param name="internalID">Error type value of the error associated with the corresponding template/IID space associated with BaseApp template set identified by the CoreTag</param>
    '''    <param name="errLog">Log to add the created entry into</param>
    '''    <param name="leud">LogEntryUserData to create a log entry for (internally uses this object instead of creating it internally)</param>
    '''    <param name="entTmplArgs">arguments to use to with string.format to format/bind the 'template' form of the message to it's final error form</param>
    Public Overridable Function AddEntryIf(Of TagT)(internalID As IIDT, errLog As Log, leud As LogEntryUserData, [in] As LogEntryRegistry(Of IIDT, TagT), ParamArray entTmplArgs() As Object) As LogEntry
        Dim ent As LogEntry = CreateEntryIf(internalID, leud, [in], entTmplArgs)
        Return If(ent Is Nothing, Nothing, errLog.AddEntry(ent))
    End Function

    Public Overridable Function CreateEntryIf(Of TagT)(internalID As IIDT, [in] As LogEntryRegistry(Of IIDT, TagT), ParamArray entTmplArgs() As Object) As LogEntry
        ' The registry is consulted before the prototype is looked up. The result is Nothing
        ' either when the ID is taboo or when no prototype is mapped to it.
        Return If(IsTaboo(internalID, [in]), Nothing, CreateEntry(internalID, entTmplArgs))
    End Function

    Public Overridable Function CreateEntryIf(Of TagT)(internalID As IIDT, forEnt As Object, [in] As LogEntryRegistry(Of IIDT, TagT), ParamArray entTmplArgs() As Object) As LogEntry
        ' The user data wraps only the entity passed in. It replaces any UserData on the
        ' created entry.
        Return If(IsTaboo(internalID, forEnt, [in]), Nothing, CreateEntry(internalID, LEUD(forEnt), entTmplArgs))
    End Function


    Public Overridable Function CreateEntryIf(Of TagT)(internalID As IIDT, forEntTpe As Type, [in] As LogEntryRegistry(Of IIDT, TagT), ParamArray entTmplArgs() As Object) As LogEntry
        Return If(IsTaboo(internalID, forEntTpe, [in]), Nothing, CreateEntry(internalID, LEUD(forEntTpe), entTmplArgs))
    End Function


    Public Overridable Function CreateEntryIf(Of TagT)(internalID As IIDT, leud As LogEntryUserData, [in] As LogEntryRegistry(Of IIDT, TagT), ParamArray entTmplArgs() As Object) As LogEntry
        Return If(IsTaboo(internalID, leud, [in]), Nothing, CreateEntry(internalID, leud, entTmplArgs))
    End Function

    Public Sub AssertEntityType(entType As Type)
        If Common.Reflection.UtilFuncs.IsA(_entType, entType, False) Then Return
        ' A Nothing type is shown as "<None>" so the message can still be built.
        Throw New ApplicationError("Log Entry Manager assertion failed.  Manger entry type is " + If(_entType Is Nothing, "<None>", _entType.Name) + " and required type is " + If(entType Is Nothing, "<None>", entType.Name) + ".")
    End Sub

    Protected Sub RegisterEntry(Of TagT)(internalID As IIDT, lep As LogEntryPrototype, tag As TagT, into As LogEntryRegistry(Of IIDT, TagT))
        If lep Is Nothing Then
            Dim iidStr As String = "Unknown ID"
            ' For a value-type IIDT this test is always true, so the ID text is always used.
            If internalID IsNot Nothing Then iidStr = internalID.ToString()
            Throw New ApplicationError("Attempt to register an entry with internal ID " + iidStr + " into a registry.  No such internal ID is known to this manager.")
        End If
        ' ResetTag changes the prototype shared by this manager. The new tag applies to every
        ' entry created from it afterwards, including entries created for other registries.
        lep.ResetTag(tag)
        ' Unlike the other overload, this one discards the value returned by the registry.
        into.RegisterEntry(_entType, internalID, lep)
    End Sub

    Protected Function RegisterEntry(Of TagT)(internalID As IIDT, lep As LogEntryPrototype, into As LogEntryRegistry(Of IIDT, TagT)) As TagT
        If lep Is Nothing Then
            Dim iidStr As String = "Unknown ID"
            If internalID IsNot Nothing Then iidStr = internalID.ToString()
            Throw New ApplicationError("Attempt to register an entry with internal ID " + iidStr + " into a registry.  No such internal ID is known to this manager.")
        End If
        Return into.RegisterEntry(_entType, internalID, lep)
    End Function

    Protected Function GetPrototype(internalID As IIDT, create As Boolean) As LogEntryPrototype
        Dim le As LogEntryPrototype = Nothing

        ' An ID not found returns Nothing unless create is True. In that case a blank default
        ' prototype is stored under the ID but not added to _catMap, so PossibleEntryIDs does
        ' not list it.
        If Not _tagMap.TryGetValue(internalID, le) Then
            If create Then
                le = New LogEntryPrototype
                _tagMap.Add(internalID, le)
            End If
        End If

        Return le
    End Function

    Protected Sub AddToCatMap(category As LogCategories, internalID As IIDT)
        Dim entrySet As HashSet(Of IIDT) = Nothing
        If Not _catMap.TryGetValue(category, entrySet) Then
            ' Most categories hold few IDs, and the set grows as needed.
            entrySet = New HashSet(Of IIDT)(1)
            _catMap.Add(category, entrySet)
        End If
        entrySet.Add(internalID)
    End Sub

    Protected Function LEUD(forIssuer As Object) As LogEntryUserData
        Return New LogEntryUserData(forIssuer)
    End Function

    Protected Function LEUD(forType As Type) As LogEntryUserData
        Return New LogEntryUserData(forType)
    End Function

    Protected Function LEUD(forIssuer As Object, forType As Type) As LogEntryUserData
        Return New LogEntryUserData(forIssuer, forType)
    End Function

    ''' <summary>
    ''' forType may be Nothing. Whatever is stored here is passed as the entity type on every
    ''' registry call and in the assertion message.
    ''' </summary>
    Public Sub New(forType As Type, Optional allowReRegistration As Boolean = False)
        _entType = forType
        _allowReRegister = allowReRegistration
    End Sub

End Class


Public Class LogEntryPrototype
    ''' <summary>
    ''' The lazy pattern matches any brace pair, such as "{0}", "{name}" or "{}". Escaped braces
    ''' like "{{0}}" also match, so they still mark the template as needing formatting.
    ''' </summary>
    Private Const FMTRX As String = "\{.*?\}"

    Private _Category As LogCategories
    Private _Description As String
    Private _Tag As Object
    Private _TemplateText As String
    Private _BulkTemplateText As String
    Private ReadOnly _needFmt As Boolean

    Public ReadOnly Property Category As LogCategories
        Get
            Return _Category
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return _Description
        End Get
    End Property

    Public ReadOnly Property Tag As Object
        Get
            Return _Tag
        End Get
    End Property

    Public ReadOnly Property TemplateText As String
        Get
            Return _TemplateText
        End Get
    End Property

    Public ReadOnly Property BulkTemplateText As String
        Get
            Return _BulkTemplateText
        End Get
    End Property

    '''    <summary>
    '''        Sets the prototype's Tag value to a given object, which is used
    '''        by all entries created afterwards.
    '''    </summary>
    '''    <param name="newTag">New tag to use in all generated instances of the
    '''           log entry</param>
    Public Sub ResetTag(newTag As Object)
        _Tag = newTag
    End Sub

    Public Function CreateEntry(ParamArray tmplArgs() As Object) As LogEntry
        ' Formatting happens only when the template contains a brace pair and arguments are
        ' given. Without arguments the text is kept verbatim. For example, "File {0} missing"
        ' with no arguments stays as written, and with "a.txt" it becomes "File a.txt
        ' missing". Passing fewer arguments than placeholders throws FormatException.
        Return If(_needFmt AndAlso tmplArgs.Length > 0, New LogEntry(Category, String.Format(TemplateText, tmplArgs), _Tag), New LogEntry(Category, TemplateText, _Tag))
    End Function

    Public Function CreateBulkEntry(ParamArray tmplArgs() As Object) As LogEntry
        ' Unlike CreateEntry, this ignores _needFmt and formats whenever any argument is
        ' given.
        Return If(tmplArgs.Length > 0, New LogEntry(Category, String.Format(BulkTemplateText, tmplArgs), _Tag), New LogEntry(Category, BulkTemplateText, _Tag))
    End Function

    Public Sub New(Optional category As LogCategories = LogCategories.Task, Optional tmplTxt As String = "", Optional desc As String = "", Optional bulkTmplTxt As String = "")
        ' Prototypes built this way start with a Nothing tag until ResetTag is called.
        Me.New(Nothing, category, tmplTxt, desc, bulkTmplTxt)
    End Sub

    Public Sub New(tag As Object, Optional category As LogCategories = LogCategories.Task, Optional tmplTxt As String = "", Optional desc As String = "", Optional bulkTmplTxt As String = "")
        _Tag = tag
        _Category = category
        _Description = desc
        _TemplateText = tmplTxt
        _BulkTemplateText = bulkTmplTxt
        ' This is evaluated once, and tmplTxt must not be Nothing, because Regex.Match rejects
        ' a null input. If the template has braces but no valid placeholder, the later
        ' String.Format call throws FormatException.
        _needFmt = System.Text.RegularExpressions.Regex.Match(tmplTxt, FMTRX).Success
    End Sub

End Class
