using Torvolio.CyMath;
using Torvolio.CyRoof;

namespace C1Roof
{
    public partial class C1Poly3W
    {
        /// <summary>
        /// A copy without the points that add nothing to the outline (see Poly3W.DeleteAligningPoints);
        /// the tag is taken over.
        /// </summary>
        public C1Poly3W DeleteAligningPoints(double pointTolerance, double angleTolerance)
        {
            Poly3W source = new Poly3W();
            source.Closed = this.Closed;
            foreach (Vector3 point in this.Points)
            {
                source.Points.Add(point);
            }
            Poly3W reduced = source.DeleteAligningPoints(pointTolerance, angleTolerance);
            C1Poly3W result = new C1Poly3W();
            result.Closed = reduced.Closed;
            foreach (Vector3 point in reduced.Points)
            {
                result.Points.Add(point);
            }
            result.Tag = this.Tag;
            return result;
        }
    }
}
