/*
 * Orders two Vector3 values passed as objects by the kernel's vector comparison, for non-generic
 * sorting and searching.
 */
using System;
using System.Collections;

internal sealed class VectorComparer : IComparer
{
    // Methods
    public int Compare(object x, object y)
    {
        int order = KernelEntryPoints.CompareVectors((Torvolio.CyMath.Vector3) x, (Torvolio.CyMath.Vector3) y);
        GC.KeepAlive(this);
        return order;
    }
}
