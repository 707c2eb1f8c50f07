using System;

using Torvolio.PrilaZo;
using Torvolio.CyMath;

namespace Torvolio.CyVisu.Public
{
	/// <summary>
	/// Describes a Measurement in Space. The difference to a measuremement node is,
	/// that this class is used inside the common resources tree. It only 
	/// contains node pointers to show where the measurement may be attached to. 
	/// The measurement node itself must be derived from baseSceneNode3D
	/// </summary>
	[Serializable]
	public class Measurement3D : ICloneable
	{ // of class Measurement3D

		#region Properties ---------------------------------------------------------------
		/// <summary>
		/// The actual node the measurement was attached to
		/// </summary>
		public ISceneNode Node1 ;
		
		/// <summary>
		/// The measurement value was determined to this scene node
		/// </summary>
		public ISceneNode Node2 ;

		/// <summary>
		/// the color of the measurement 
		/// </summary>
		public Color4 Color
		{
			get{return color;}
			set{color=value;}
		}

		/// <summary>
		/// The text height in pixel. Is not used at the moment (bitmap fonts), keep unset!
		/// </summary>
		public int TextHeight
		{
			get {return textHeight;}
			set {textHeight = value;}
		}

		public bool IsAngleMeasurement { get; set; }
		
		public bool ShowSimpleAngleMeasurement { get; set; }

		#endregion Properties ---------------------------------------------------------------
		public object Clone()
		{		
			// A fresh instance with default values that then receives the copied fields.
			Measurement3D newM = new Measurement3D();
			newM.CopyValuesFrom(this);
			return newM;
			
		}

		/// <summary>
		/// Node references are shared with the source, while the three positions are copied value
		/// by value into this object's own vectors.
		/// </summary>
		public void CopyValuesFrom(Measurement3D other)
		{
			if (other == null)
			{
				throw new BaseArgumentNullException();
			}

			// Both nodes are assigned by reference, so the copy points at the same scene nodes as
			// the source.
			this.Node1 = other.Node1;
			this.Node2 = other.Node2;
			this.Label = other.Label;
			this.Factor = other.Factor;
			this.Selected = other.Selected;
			this.Color = other.Color;
			this.TextHeight = other.TextHeight;
			this.IsAngleMeasurement = other.IsAngleMeasurement;
			this.ShowSimpleAngleMeasurement = other.ShowSimpleAngleMeasurement;
			// The positions are filled in place rather than replaced, so this object keeps its own
			// vector instances.
			this.Position1.CopyValuesFrom(other.Position1);
			this.Position2.CopyValuesFrom(other.Position2);
			this.LabelPosition.CopyValuesFrom(other.LabelPosition);
		}

		public void CopyValuesTo(Measurement3D other)
		{
			if (other == null)
			{
				throw new BaseArgumentNullException();
			}

			// Delegates to CopyValuesFrom on the target, so both directions copy the same set of
			// fields.
			other.CopyValuesFrom(this);
		}

		#region memvars

		/// <summary>
		/// The position of the first node
		/// </summary>
		public Vector3 Position1 = new Vector3();
	
		/// <summary>
		/// The position of the second node
		/// </summary>
		public Vector3 Position2 = new Vector3();
		
		/// <summary>
		/// The last measured mouse position
		/// </summary>
		public Vector3 LabelPosition = new Vector3();

		/// <summary>
		/// The measurement text
		/// </summary>
		public string Label = "m";

		/// <summary>
		/// The factor between the distance measurement and the length
		/// in the measurement unit
		/// </summary>
		public double Factor = 1.0;

		/// <summary>
		/// Selected or not
		/// </summary>
		public bool Selected;

		/// <summary>
		/// the color of the measurement 
		/// </summary>
		private Color4 color = new Color4(0.0,0.67,0.82);

		/// <summary>
		/// The text height in pixel.
		/// </summary>
		private int textHeight = 36;

		#endregion memvars
	
	} // of class Measurement3D

} // of namespace
