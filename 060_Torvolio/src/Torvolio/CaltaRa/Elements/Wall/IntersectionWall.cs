using System;
using Torvolio.CyMath;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa.Elements.Wall
{
    ///<summary>Stores the guid of an intersecting wall an the location 
    ///(where it intersects) for a basewall.</summary>
    public class IntersectionWall
    {
        private Guid wallGuid;
        private IntersectionLocation location;

        /// <summary>
        /// Only the wall's guid is kept, not the wall itself; wall must not be null.
        /// </summary>
        public IntersectionWall(BaseWall wall, IntersectionLocation loc)
        {
            this.wallGuid = wall.ObjectGuid;
            this.location = loc;
        }

        public Guid WallGuid {
            get { return this.wallGuid; }
        }

        public IntersectionLocation Location {
            get { return this.location; }
        }
    }
}
