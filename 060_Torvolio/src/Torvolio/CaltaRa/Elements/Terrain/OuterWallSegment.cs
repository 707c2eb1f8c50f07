using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	/// <summary>
	/// Serializable segment for the outer walls <see cref="OuterWall"/>
	/// </summary>
	[Serializable]
	public class OuterWallSegment : PathSegment, ICopyable<OuterWallSegment>, ICloneable, ISerializable
	{
		/// <summary>
		/// Serializable field for the foundation guid <see cref="Guid"/>.
		/// </summary>
		private Guid foundationGuid;

		/// <summary>
		/// Serializable field of the top plate guid <see cref="Guid"/>.
		/// </summary>
		private Guid topPlateGuid;

		/// <summary>
		/// Constructor to create an object with an initial value.
		/// </summary>
		/// <param name="segmentLine">The line of the segment.</param>
		/// <param name="width">The width of the segment.</param>
		/// <param name="index">The index of the segment.</param>
		/// <param name="pathIndex">The path index of the segment.</param>
		public OuterWallSegment(Line3 segmentLine, double width, int index, int pathIndex) : base(segmentLine, width, index, pathIndex)
		{
		}

		/// <summary>
		/// Deserialization constructor, just base class fields
		/// </summary>
		/// <param name="info">Serialization object that holds the data to deserialize a class instance.</param>
		/// <param name="context">Streaming context.</param>
		public OuterWallSegment(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Guids are read only when their names are present, so data without them leaves
			// Guid.Empty.
			SerializationInfoEnumerator enumerator = info.GetEnumerator();
			while (enumerator.MoveNext())
			{
				switch (enumerator.Name)
				{
					case "foundationGuid":
						foundationGuid = (Guid)info.GetValue(enumerator.Name, typeof(Guid));
						break;
					case "topPlateGuid":
						topPlateGuid = (Guid)info.GetValue(enumerator.Name, typeof(Guid));
						break;
				}
			}
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Source object to copy from.</param>
		public OuterWallSegment(OuterWallSegment source) : base(source)
		{
			// copy all fields from source to this
			source.CopyLocalFieldsTo(this);
		}

		/// <summary>
		/// Get/set FoundationGuid <see cref="Guid"/>.
		/// </summary>
		public Guid FoundationGuid
		{
			get
			{
				return foundationGuid;
			}
			set
			{
				foundationGuid = value;
			}
		}

		/// <summary>
		/// Get/set TopPlateGuid <see cref="Guid"/>.
		/// </summary>
		public Guid TopPlateGuid
		{
			get
			{
				return topPlateGuid;
			}
			set
			{
				topPlateGuid = value;
			}
		}

		/// <summary>
		/// Copy all local fields to target object.
		/// </summary>
		/// <param name="destination">Destination object to copy to.</param>
		public void CopyValuesTo(OuterWallSegment destination)
		{
			// Both directions go through CopyLocalFieldsTo, which copies the base fields and then
			// the two guids.
			destination.CopyValuesFrom(this);
		}

		/// <summary>
		/// Copy all fields from source object to this.
		/// </summary>
		/// <param name="source">Source object to copy from.</param>
		public void CopyValuesFrom(OuterWallSegment source)
		{
			source.CopyLocalFieldsTo(this);
		}

		protected override void CopyLocalFieldsTo(PathSegment target)
		{
			base.CopyLocalFieldsTo(target);
			OuterWallSegment segment = target as OuterWallSegment;
			// The guids are copied only when the target is also an OuterWallSegment; other
			// PathSegment targets get only the base fields.
			if (segment != null)
			{
				segment.foundationGuid = foundationGuid;
				segment.topPlateGuid = topPlateGuid;
			}
		}

		/// <summary>
		/// Create a copy of this object.
		/// </summary>
		public override object Clone()
		{
			return new OuterWallSegment(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("foundationGuid", foundationGuid);
			info.AddValue("topPlateGuid", topPlateGuid);
		}
	}
}
