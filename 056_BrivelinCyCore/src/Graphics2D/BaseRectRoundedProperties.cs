using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// The corner rounding of a 2D rectangle (<see cref="BaseRect"/>): whether its corners are
	/// rounded, the radius of each corner (in the order of the rectangle's corners), whether all
	/// corners take the same radius, and how many segments an arc is made of.
	/// </summary>
	[Serializable]
	public class BaseRectRoundedProperties : BaseProperties, ICyDialogPageProvider
	{
		private double[] arcSize = new double[4];
		private bool roundEdges;
		private int segmentsCount = 8;
		private bool allEdgesSameRadius = true;

		public BaseRectRoundedProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		public BaseRectRoundedProperties(BaseRectRoundedProperties source)
			: base(source)
		{
			source.CopyValuesTo(this);
		}

		protected BaseRectRoundedProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.arcSize = (double[])info.GetValue("ArcSize", typeof(double[]));
			this.roundEdges = info.GetBoolean("RoundEdges");
			this.segmentsCount = info.GetInt32("SegmentsCount");
			this.allEdgesSameRadius = info.GetBoolean("AllEdgesSameRadius");
		}

		/// <summary>The radii of the four corners.</summary>
		public double[] ArcSize
		{
			get { return this.arcSize; }
		}

		public bool RoundEdges
		{
			get { return this.roundEdges; }
			set { this.roundEdges = value; }
		}

		/// <summary>The number of straight segments a rounded corner is made of.</summary>
		public int SegmentsCount
		{
			get { return this.segmentsCount; }
			set { this.segmentsCount = value; }
		}

		public bool AllEdgesSameRadius
		{
			get { return this.allEdgesSameRadius; }
			set { this.allEdgesSameRadius = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			BaseRectRoundedProperties target = destination as BaseRectRoundedProperties;
			if (target != null && target != this)
			{
				target.arcSize = (double[])this.arcSize.Clone();
				target.roundEdges = this.roundEdges;
				target.segmentsCount = this.segmentsCount;
				target.allEdgesSameRadius = this.allEdgesSameRadius;
			}
		}

		/// <summary>
		/// The page of the 2D graphics plug-in that shows these properties.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			return this.FireDialogPages(args);
		}

		public override object Clone()
		{
			return new BaseRectRoundedProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("ArcSize", this.arcSize);
			info.AddValue("RoundEdges", this.roundEdges);
			info.AddValue("SegmentsCount", this.segmentsCount);
			info.AddValue("AllEdgesSameRadius", this.allEdgesSameRadius);
		}
	}
}
