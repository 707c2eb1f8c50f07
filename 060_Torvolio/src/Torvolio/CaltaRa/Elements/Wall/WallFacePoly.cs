/*
 * Wraps a 3D polygon as a wall face that records its face location, a visibility flag (true unless
 * a constructor says otherwise) and an "original" flag (false unless the four-argument constructor
 * sets it). The copy constructor, and Clone through it, carries all three values over.
 * WallFacePolyComparer orders these polygons by comparing their Location values and rejects any
 * other argument type.
 */
using System;
using System.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>
    /// Provides the definition of a special polygon class for wall faces.
    /// It holds an visibility flag.
    /// </summary>
    [Serializable]
    public class WallFacePoly : Poly3Ex, ICloneable
    {
        /// <summary>
        /// An internal flag, storing whether this is the wall's original polygon or not
        /// </summary>
        bool _original;

        WallFaceLocation _loc;
        bool _visible;

        public WallFacePoly(WallFaceLocation loc) : base()
        {
            _loc = loc;
            _visible = true;
            // There is no setter for the original flag, so only the four-argument constructor or a
            // copy can mark a polygon as original.
            _original = false;
        }

        public WallFacePoly(Poly3 poly, WallFaceLocation loc) : base(poly)
        {
            _loc = loc;
            _visible = true;
            _original = false;
        }

        public WallFacePoly(Poly3 poly, WallFaceLocation loc, bool vis) : this(poly, loc)
        {
            _visible = vis;
        }

        public WallFacePoly(Poly3 poly, WallFaceLocation loc, bool vis, bool org) : this(poly, loc, vis)
        {
            _original = org;
        }

        /// <summary>
        /// Clone relies on this constructor, so a clone keeps the source's location, visibility and
        /// original marking.
        /// </summary>
        public WallFacePoly(WallFacePoly poly) : base(poly)
        {
            _loc = poly._loc;
            _visible = poly.Visible;
            _original = poly.Original;
        }

        #region ICloneable Members
        public object Clone()
        {
            return new WallFacePoly(this);
        }
        #endregion

        public WallFaceLocation Location
        {
            get { return _loc; }
            set { _loc = value; }
        }

        public bool Original => _original;

        public bool Visible
        {
            get { return _visible; }
            set { _visible = value; }
        }
    }

    /// <summary>
    /// Compares wall face polygons by their location.
    /// </summary>
    public class WallFacePolyComparer : IComparer
    {
        #region IComparer Members

        public int Compare(object p1, object p2)
        {
            // The type check runs before the casts, so a null argument or an object of another
            // type is logged and rejected with ArgumentException instead of failing on the cast.
            if (!(p1 is WallFacePoly) || !(p2 is WallFacePoly))
            {
                Logging.Log(this, "Compare", "The objects to compare must be of type 'WallFacePoly'", LoggingType.Error);
                throw new ArgumentException("The objects to compare must be of type 'WallFacePoly'");
            }
            WallFacePoly wp1 = (WallFacePoly)p1;
            WallFacePoly wp2 = (WallFacePoly)p2;

            // Uses the location type's relational operators; polygons with equal locations compare
            // as 0.
            if (wp1.Location < wp2.Location) return -1;
            if (wp1.Location > wp2.Location) return 1;
            return 0;
        }
        #endregion
    }
}
