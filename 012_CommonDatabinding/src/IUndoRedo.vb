Imports Common.Undoing

''' <summary>
''' A collection whose mutators can take an <see cref="IUndoPack"/>. While such a mutator runs,
''' LastUndoPack holds the pack it was given, so the handlers of the collection's change events
''' can add their undoables to it (see <see cref="UtilFuncs.ResolveUndoPack"/>). Outside such a
''' call it is Nothing.
''' </summary>
Public Interface IUndoRedo

    ReadOnly Property LastUndoPack As IUndoPack

End Interface
