/*
 * Area polygon information for rooms: it adds a BRoom.AreaPolyType to the factor held by
 * AreaPolyInfo. The type is serialized under the key "polyType", carried over by the copy
 * constructor and Clone, and copied by the CopyValuesTo/CopyValuesFrom pair, which both go through
 * CopyValuesFrom.
 */
using System;
using System.Xml.Xsl;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCatalog;

namespace Torvolio.CaltaRa.Model
{
	[Serializable]
	public class RoomAreaPolyInfo : AreaPolyInfo
	{
		#region Variables
			private BRoom.AreaPolyType polyType;
		#endregion
		public RoomAreaPolyInfo(double polyFactor, BRoom.AreaPolyType areaPolyType ) : base( polyFactor ) 
		{
			this.polyType = areaPolyType;
		}
			
		public RoomAreaPolyInfo( RoomAreaPolyInfo srcInfo ) : base( srcInfo )
		{
			if ( srcInfo == null )
                throw new BaseArgumentNullException("srcInfo");
			this.polyType = srcInfo.polyType;
		}

		protected RoomAreaPolyInfo( SerializationInfo b, StreamingContext c ) : base( b, c )
		{
			// The key must match the one used in GetObjectData.
			this.polyType = 
				(BRoom.AreaPolyType)b.GetValue ( "polyType", typeof( BRoom.AreaPolyType ) );
		}

		#region ICloneable Implementation

		public override object Clone()
		{
			return new RoomAreaPolyInfo ( this );
		}

		#endregion

		#region ISerializable Implementation

		public override void GetObjectData(
			SerializationInfo info, 
			StreamingContext context )
		{
			base.GetObjectData(info, context);
			info.AddValue ( "polyType", polyType );
		}

		#endregion

        public BRoom.AreaPolyType PolygonType { get { return this.polyType; } }

		#region Copy Value Functions

        /// <summary>
        /// Delegates to the destination's CopyValuesFrom, so an override there covers copying in
        /// both directions. Copying onto itself does nothing.
        /// </summary>
        public virtual void CopyValuesTo(RoomAreaPolyInfo destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            destination.CopyValuesFrom(this);
        }

        public virtual void CopyValuesFrom(RoomAreaPolyInfo source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            if (source == this)
                return;

            // The base copies its own values first, then the polygon type is taken over.
            base.CopyValuesFrom(source);

            this.polyType = source.polyType;
        }

		#endregion
	}
}
