using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyVisu.Public
{
	/// <summary>
	/// Data structure for the manual line rendering. Does not use the
	/// node hierarchy
	/// </summary>
	[Serializable]
	public class ColoredLine3 : ICloneable
	{
		#region Properties ---------------------------------------------------------------
			
		/// <summary>
		/// The line to draw
		/// </summary>
		public Line3 Line
		{
			get { return line; }
			set { line = value; }
		}

		/// <summary>
		/// Draw the line infinitely whitout the end position
		/// </summary>
		public bool Endless
		{
			get { return endless; }
			set { endless = value; }
		}

		/// <summary>
		/// The color of the line
		/// </summary>
		public Color4 Color
		{
			get{ return color; }
			set{ color = value; }
		}
		
		/// <summary>
		/// Line is selected or not
		/// </summary>
		public bool Selected
		{
			get{ return selected; }
			set{ selected = value; }
		}

		/// <summary>
		/// Color of the line when it is selected
		/// </summary>
		public Color4 SelectedColor
		{
			get{ return selColor; }
			set{ selColor = value; }
		}

		/// <summary>
		/// If the parent node of the line is set, it will inherit the parents transformation
		/// w.r.t. the scene. Therefore, it is driven into the frustum
		/// culling i.e. it is deleted if it is out of sight
		/// </summary>
		public ISceneNode ParentNode
		{
			get { return parentNode; }
			set { parentNode = value; }
		}

		/// <summary>
		/// If a reference perpendicular plane exist, the axis helper snaps automatically along the
		/// perpendicular plane to the constraint axis. If this is null, no perpendicular reference is used,
		/// the AxisHelper::PerpReference must be set manually then
		/// </summary>
		public Plane ReferencePlane
		{
			get { return referencePlane; }
			set { referencePlane = value; }
		}
		
		/// <summary>
		/// determines of the rendering takes place in a render queue that is finished
		/// after all other elements have been painted.
		/// </summary>
		public bool StayOnTop
		{
			get {return overPaint;}
			set {overPaint = value;}
		}

		/// <summary>
		/// The renderedd width of the line in pixels. Default is 1.0f
		/// </summary>
		public float Width
		{
			get {return width;}
			set {width = value;}
		}

		#endregion Properties ---------------------------------------------------------------


		#region private area
		/// <summary>
		/// The line to draw
		/// </summary>
		private Line3 line;

		/// <summary>
		/// Draw the line infinitely whitout the end position
		/// </summary>
		private bool endless;

		/// <summary>
		/// The color of the line
		/// </summary>
		private Color4 color;

		/// <summary>
		/// Line is selected or not
		/// </summary>
		private bool selected = false;

		/// <summary>
		/// Color of the line when it is selected
		/// </summary>
		private Color4 selColor;

		/// <summary>
		/// If a reference perpendicular plane exist, the axis helper snaps automatically along the
		/// perpendicular plane to the constraint axis. If this is null, no perpendicular reference is used,
		/// the AxisHelper::PerpReference must be set manually then
		/// </summary>
		private Plane referencePlane = null;

		/// <summary>
		/// Backing field for StayOnTop.
		/// </summary>
		private bool overPaint = false;

		/// <summary>
		/// The render width in pixels for the line
		/// </summary>
		private float width = 1.0f;

		/// <summary>
		/// If the parent node of the line is set, it will inherit the parents transformation
		/// w.r.t. the scene. Therefore, it is driven into the frustum
		/// culling i.e. it is deleted if it is out of sight
		/// </summary>
		private ISceneNode parentNode;


		#endregion private area

		#region construction


		/// <summary>
		/// Initialize with default values
		/// </summary>
		public ColoredLine3() 
			: base()
		{
			// Defaults are green for the normal colour and yellow when selected, with no reference
			// plane and normal render order.
			line = new Line3();
			endless = false;
			color  = new Color4(0.0, 1.0, 0.0);
			selColor = new Color4(1.0, 1.0, 0);
			selected = false;
			referencePlane = null;
			overPaint = false;
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		public ColoredLine3(ColoredLine3 l2)
		{
			if (l2 == null)
			{
				throw new BaseArgumentNullException("l2", "trying to initialize a 'ColoredLine3' object");
			}			

			// Line, colours and plane are copied into new instances so that later edits to the
			// source line do not show through.
			line = new Line3(l2.Line);
			endless = l2.Endless;
			color = new Color4(l2.Color);
			selColor = new Color4(l2.SelectedColor);
			selected = l2.Selected;
			// A null plane in the source stays null rather than being copied.
			referencePlane = (l2.ReferencePlane != null) ? 
							new Plane(l2.ReferencePlane) : null;
			overPaint = l2.StayOnTop;
			width = l2.width;
		
		}
		
		/// <summary>
		/// Standard constructor
		/// </summary>
		/// <param name="srcLine">The line instance</param>
		/// <param name="endless">flag for endless line - drawn without an end</param>
		/// <param name="srcColor">Color of the line</param>
		/// <param name="selColor">Color of the line when selected</param>
		/// <param name="selected">Wether the line is selected or not</param>
		/// <param name="referencePlane">Reference perpendicular plane, may be null</param>
		/// <param name="stayOnTop">determines of the rendering takes place in a render queue
		///		that is finished after all other elements have been painted</param>
		public ColoredLine3(
			Line3	srcLine, 
			bool	endless, 	
			Color4	srcColor, 	
			Color4	selColor, 	
			bool	selected, 
			Plane	referencePlane,
			bool	stayOnTop
			)
			: base()
		{

			// Line and both colours are required; only the reference plane may be null.
			if (srcLine == null)
			{
				throw new BaseArgumentNullException("srcLine", "trying to initialize a 'ColoredLine3' object");
			}			
			if (srcColor == null)
			{
				throw new BaseArgumentNullException("srcColor", "trying to initialize a 'ColoredLine3' object");
			}			
			if (selColor == null)
			{
				throw new BaseArgumentNullException("selColor", "trying to initialize a 'ColoredLine3' object");
			}
			
			
			// Copies of the passed line and colours are stored, so the caller may go on changing
			// its own instances.
			line = new Line3(srcLine);
			this.endless = endless;
			this.selColor = new Color4(selColor);
			this.color = new Color4(srcColor);
			this.selected = selected;
			if (referencePlane != null)
			{
				this.referencePlane = new Plane(referencePlane);
			}
			else
			{
				referencePlane = null;
			}
			overPaint = stayOnTop;
		}

		/// <summary>
		/// Restores the entries written by GetObjectData by key, so the key names must match the
		/// ones used there.
		/// </summary>
		protected ColoredLine3(SerializationInfo info, StreamingContext context)
		{
			// read the data in the same order we wrote it

			line = (Line3)info.GetValue("Line", typeof(Line3));
			endless = (bool)info.GetValue("Endless", typeof(bool));
			color = (Color4)info.GetValue("Color", typeof(Color4));
			selColor = (Color4)info.GetValue("SelectedColor", typeof(Color4));
			selected = (bool)info.GetValue("Selected", typeof(bool));
			// A ReferencePlane entry exists only when HasPlane is true, so it is read only then
			// and the plane otherwise stays null.
			bool hasRef = (bool)info.GetValue("HasPlane", typeof(bool));
			referencePlane = null;
			if (hasRef)
			{
				referencePlane = (Plane)info.GetValue("ReferencePlane", typeof(Plane));
			}
			overPaint = (bool)info.GetValue("StayOnTop", typeof(bool) );

			// Streams without a Width entry make GetValue throw; any failure while reading Width
			// falls back to the 1.0f default instead of failing the whole load.
			try
			{
				width = (float)info.GetValue("Width", typeof(float));
			}
			catch
			{
				width = 1.0f;
			}
		}

		#endregion construction
	
		#region ICloneable Implementation
		///<summary>
		///Deep copy
		///</summary>
		public object Clone()
		{
			return new ColoredLine3(this);
		}
		#endregion ICloneable Implementation

		#region ISerializable Members

		/// <summary>
		/// Every key written here is read back by the protected serialization constructor, so
		/// renaming or dropping one breaks loading of saved lines.
		/// </summary>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
		
			info.AddValue("Line", line);
			info.AddValue("Endless", endless);
			info.AddValue("Color", color );
			info.AddValue("SelectedColor", selColor);
			info.AddValue("Selected",selected);
			// Written before the optional plane so the reader knows whether a ReferencePlane entry
			// follows.
			info.AddValue("HasPlane", referencePlane != null);
			if (referencePlane != null)
			{
				info.AddValue("ReferencePlane", referencePlane);
			}
			info.AddValue("StayOnTop", overPaint );

			// Written last; the reader treats a missing Width as 1.0f.
			info.AddValue("Width", width);
		}

		#endregion

	}

}
