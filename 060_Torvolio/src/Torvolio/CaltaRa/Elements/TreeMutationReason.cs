namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// None is the default value 0, meaning no tree change.
    /// </summary>
    public enum TreeMutationReason
    {
        None,
        Inserted,
        Removed,
        Changed,
        ExChanged,
        Transformed,
        // The callers name these; each has its own value.
        Building3D, CopyElement, ElementInserted, Fill, Insert, Model, Move, MutationInit, NOMUTATION, REQUEST_FROM_BEAM, Replacement, Transformation, USERACTION, Undo, Update, add, eStandAloneNew, posture,
    }
}
