/*
 * Holds the outcome of a snap query: a hit flag, which SnapFlags kind matched, and the node, face,
 * plane, line and point involved.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;



namespace Torvolio.CyVisu.Public
{
    /// <summary>
    /// A default instance has hit false, NodeHit null and FaceHit 0, and 0 looks like a valid face
    /// index, so check hit first. Assignment copies the struct, but NodeHit still refers to the
    /// same node.
    /// </summary>
    public struct SnapResult
    {
        // *******************************************************************
        // hit

        public bool hit;

        // *******************************************************************
        // SnappedOn

        public SnapFlags SnappedOn;

        // *******************************************************************
        // NodeHit

        public ISceneNode NodeHit;

        // *******************************************************************
        // FaceHit

        public int FaceHit;

        // *******************************************************************
        // PlaneHit

        public Plane PlaneHit;

        // *******************************************************************
        // LineHit

        public Line3 LineHit;

        // *******************************************************************
        // PointHit

        public Vector3 PointHit;
    };
}
