/*
 * Holds one visible area as 3D contours, together with the object it belongs to. When built in
 * Compute, that object is the tag given for its face. ViewMan2D is not set by the constructor and
 * stays null until the setter is called.
 */
using Brivelin.CyMath.Geo3D;
using Brivelin.CyCore;


namespace Brivelin.PlugIns.PsiTherm3D.MathTools.VisibleSurfaceDetection
{
    /// <summary>
    /// Class:	VisibleSurface
    ///	Inherits:	None
    ///	Description: Görünür alanların saklanması için
    /// </summary>
    public class VisibleSurface
    {
        private object parent;
        private Poly3Ex contours;
        private ViewMan2D viewMan;

        public VisibleSurface(object parentObject, Poly3Ex conturs)
        {
            contours = conturs;
            this.parent = parentObject;
        }

        public object ParentObject
        {
            get => this.parent;
        }

        public Poly3Ex Conturs
        {
            get => contours;
        }

        public ViewMan2D ViewMan2D
        {
            get => viewMan;
            set => viewMan = value;
        }
    }
}
