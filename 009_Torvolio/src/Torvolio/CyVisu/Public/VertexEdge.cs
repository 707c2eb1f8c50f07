/*
 * Describes an edge by two vertex indices v1 and v2, two face indices f1 and f2, and a double
 * named dot.
 */
using System;



namespace Torvolio.CyVisu.Public
{
    /// <summary>
    /// Serializable and made only of ints and a double, so it copies by value.
    /// </summary>
    [Serializable]
    public struct VertexEdge
    {
        // *******************************************************************
        // v1

        public int v1;

        // *******************************************************************
        // v2

        public int v2;

        // *******************************************************************
        // f1

        public int f1;

        // *******************************************************************
        // f2

        public int f2;

        // *******************************************************************
        // dot

        public double dot;
    };
}
