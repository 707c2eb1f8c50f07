using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Openings
{
	/// <summary>
	/// Base clas for the door and the window properties.
	/// </summary>
	[Serializable]
	public class BaseOpeningProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region members --------------------------------------------------------

		private bool dMitreDisabled;
		/// <summary>
		/// Both mitre sides start allowed; only a roof window's Initialize(true) turns them off.
		/// </summary>
		private bool dMitreLeftAllowed = true;
		private bool dMitreRightAllowed = true;
		private Wall.WallMitreInfo dMitreLeftMitreInfo;
		private Wall.WallMitreInfo dMitreRightMitreInfo;
		private bool dRabbetDisabled;
		private RabbetType dRabbetType;
		/// <summary>
		/// These defaults hold until ReadDefaults finds a stored non-null option or a roof window
		/// zeroes the depth.
		/// </summary>
		private double dRabbetDepth = 0.1;
		private double dRabbetTop = 1.0 / 16;
		private double dRabbetLeft = 1.0 / 16;
		private double dRabbetRight = 1.0 / 16;
		private double dRabbetBottom;
		/// <summary>
		/// Lower bound used by UpdateParentDepth, so an inside rabbet keeps at least this depth
		/// and an outside one leaves at least this much of the width.
		/// </summary>
		private const double dMinRabbetDepth = 0.001;

		#endregion

		#region construction ---------------------------------------------------

		/// <summary>
		/// Parametrized constructor.
		/// </summary>
		/// <param name="baseObjectType">Calling base object type.</param>
		/// <param name="subType">Creating sub type.</param>
		/// <remarks>E.g. door or window.</remarks>
		public BaseOpeningProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
			// A new object passes true so a roof window also gets its mitre and rabbet values
			// reset, not just the disable flags.
			Initialize(true);
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Source object.</param>
		public BaseOpeningProperties(BaseOpeningProperties source)
			: base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

			// The base constructor has already dereferenced source, so a null source may fail
			// there before this check is reached.
			source.CopyDeepTo(this);
		}

		/// <summary>
		/// Constructor for the <see cref="ISerializable">serialization</see>.
		/// </summary>
		/// <param name="info">Target serialization object.</param>
		/// <param name="contxt">Streaming context.</param>
		protected BaseOpeningProperties(SerializationInfo info, StreamingContext contxt)
			: base(info, contxt)
		{
			// The disable flags are not serialized; Initialize below rebuilds them from
			// BaseObjectType instead.
			dMitreLeftAllowed = (bool)info.GetValue("mitreLeftAllowed", typeof(bool));
			dMitreRightAllowed = (bool)info.GetValue("mitreRightAllowed", typeof(bool));
			dMitreLeftMitreInfo = (Wall.WallMitreInfo)info.GetValue("mitreLeftInfo", typeof(Wall.WallMitreInfo));
			dMitreRightMitreInfo = (Wall.WallMitreInfo)info.GetValue("mitreRightInfo", typeof(Wall.WallMitreInfo));
			dRabbetType = (RabbetType)info.GetValue("rabbetType", typeof(RabbetType));
			dRabbetDepth = (double)info.GetValue("rabbetDepth", typeof(double));
			dRabbetTop = (double)info.GetValue("rabbetTop", typeof(double));
			dRabbetLeft = (double)info.GetValue("rabbetLeft", typeof(double));
			dRabbetRight = (double)info.GetValue("rabbetRight", typeof(double));
			dRabbetBottom = (double)info.GetValue("rabbetBottom", typeof(double));

			// False keeps the stored values: a loaded roof window gets its disable flags back
			// without its saved mitre and rabbet values being overwritten.
			Initialize(false);
		}

		#endregion

		#region methods --------------------------------------------------------

		/// <summary>
		/// Copies the values from this object into the specified object.
		/// </summary>
		/// <param name="destination">Destination object.</param>
		/// <exception cref="BaseArgumentNullException">Destination is a null reference.</exception>
		/// <exception cref="BaseArgumentException">Parameter has not the correct derived type.</exception>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			// Copying onto itself is skipped, since CopyDeepTo would copy every field onto itself
			// anyway.
			if (destination == this)
			{
				return;
			}
			BaseOpeningProperties d = destination as BaseOpeningProperties;
			if (d == null)
			{
				throw new BaseArgumentException("Parameter has not type 'BaseOpeningProperties'.", "destination");
			}

			// Only the fields of this class are copied here; base class values are not copied by
			// this method.
			CopyDeepTo(d);
		}

		/// <summary>
		/// Adds the dialog pages to the arguments.
		/// </summary>
		/// <param name="args">Event arguments.</param>
		/// <returns>True if page was added successfuly.</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);

			// Send event.
			base.FireAddingDialogPages(e);

			// Send after event.
			base.FireAddedDialogPages(e);

			// Always true, whatever the event handlers did.
			return true;
		}

		/// <summary>
		/// Reads the user defaults from the configuration.
		/// </summary>
		/// <param name="eventArgs">Event args object.</param>
		/// <returns>True if success.</returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// An empty category leaves every value unchanged and reports failure.
			CyConfigCategory c = eventArgs.ConfigCategory;
			if (c == null)
			{
				return false;
			}

			// A missing option or a null value keeps the current field, so partial configurations
			// only override what they contain.
			CyConfigOption option = c.Options["MitreLeftAllowed"];
			if (option != null)
			{
				if (option.Value != null)
				{
					dMitreLeftAllowed = (bool)option.Value;
				}
			}

			option = c.Options["MitreRightAllowed"];
			if (option != null)
			{
				if (option.Value != null)
				{
					dMitreRightAllowed = (bool)option.Value;
				}
			}

			option = c.Options["RabbetType"];
			if (option != null)
			{
				if (option.Value != null)
				{
					// The stored value must already be boxed as a RabbetType, or this cast throws.
					dRabbetType = (RabbetType)option.Value;
				}
			}

			option = c.Options["RabbetDepth"];
			if (option != null)
			{
				if (option.Value != null)
				{
					// Stored doubles must be boxed as double; a boxed int or float would throw
					// InvalidCastException here.
					dRabbetDepth = (double)option.Value;
				}
			}

			option = c.Options["RabbetTop"];
			if (option != null)
			{
				if (option.Value != null)
				{
					dRabbetTop = (double)option.Value;
				}
			}

			option = c.Options["RabbetLeft"];
			if (option != null)
			{
				if (option.Value != null)
				{
					dRabbetLeft = (double)option.Value;
				}
			}

			option = c.Options["RabbetRight"];
			if (option != null)
			{
				if (option.Value != null)
				{
					dRabbetRight = (double)option.Value;
				}
			}

			option = c.Options["RabbetBottom"];
			if (option != null)
			{
				if (option.Value != null)
				{
					dRabbetBottom = (double)option.Value;
				}
			}

			return true;
		}

		/// <summary>
		/// Writes the user defaults to the configuration.
		/// </summary>
		/// <param name="eventArgs">Event args object.</param>
		/// <returns>True if success.</returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory c = eventArgs.ConfigCategory;
			if (c == null)
			{
				return false;
			}

			// The second argument asks for the option to be created when missing, unlike the
			// lookups in ReadDefaults.
			CyConfigOption option = c.Options["MitreLeftAllowed", true];
			if (option != null)
			{
				option.Value = dMitreLeftAllowed;
			}

			option = c.Options["MitreRightAllowed", true];
			if (option != null)
			{
				option.Value = dMitreRightAllowed;
			}

			option = c.Options["RabbetType", true];
			if (option != null)
			{
				option.Value = dRabbetType;
			}

			option = c.Options["RabbetDepth", true];
			if (option != null)
			{
				option.Value = dRabbetDepth;
			}

			option = c.Options["RabbetTop", true];
			if (option != null)
			{
				option.Value = dRabbetTop;
			}

			option = c.Options["RabbetLeft", true];
			if (option != null)
			{
				option.Value = dRabbetLeft;
			}

			option = c.Options["RabbetRight", true];
			if (option != null)
			{
				option.Value = dRabbetRight;
			}

			option = c.Options["RabbetBottom", true];
			if (option != null)
			{
				option.Value = dRabbetBottom;
			}

			// Success depends on the configuration being persisted, not only on the options being
			// set.
			return c.Configuration.PersistChanges();
		}

		#endregion

		#region ICloneable Members ---------------------------------------------

		/// <summary>
		/// Makes a clone of this object.
		/// </summary>
		/// <returns>Makes a deep copy of the object.</returns>
		public override object Clone()
		{
			// Goes through the copy constructor, so the mitre infos are copied into new instances
			// rather than shared.
			return new BaseOpeningProperties(this);
		}

		#endregion

		#region ISerializable Members ------------------------------------------

		/// <summary>
		/// Gets an instance of a SerializationInfo object to use to serialize and deserialize the target object.
		/// </summary>
		/// <param name="info">Receives the serialization data.</param>
		/// <param name="context">The destination for this serialization.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Get base data.
			base.GetObjectData(info, context);

			// Keys must match those read in the serialization constructor; renaming one breaks
			// loading of saved data.
			info.AddValue("mitreLeftAllowed", dMitreLeftAllowed);
			info.AddValue("mitreRightAllowed", dMitreRightAllowed);
			// May be null; the serialization constructor reads it back as null.
			info.AddValue("mitreLeftInfo", dMitreLeftMitreInfo);
			info.AddValue("mitreRightInfo", dMitreRightMitreInfo);
			info.AddValue("rabbetType", dRabbetType);
			info.AddValue("rabbetDepth", dRabbetDepth);
			info.AddValue("rabbetTop", dRabbetTop);
			info.AddValue("rabbetLeft", dRabbetLeft);
			info.AddValue("rabbetRight", dRabbetRight);
			info.AddValue("rabbetBottom", dRabbetBottom);
		}

		#endregion

		#region properties -----------------------------------------------------

		/// <summary>
		/// Gets the disable state of the mitre feature.
		/// </summary>
		public bool MitreDisabled
		{
			get { return dMitreDisabled; }
		}

		/// <summary>
		/// Gets or sets the mitre left allowed state.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strMitreLeftAllowed", AssignablePropertyType.SpecializedWithDependencies)]
		public bool MitreLeftAllowed
		{
			get { return dMitreLeftAllowed; }
			set { dMitreLeftAllowed = value; }
		}

		/// <summary>
		/// Gets or sets the mitre right allowed state.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strMitreRightAllowed", AssignablePropertyType.SpecializedWithDependencies)]
		public bool MitreRightAllowed
		{
			get { return dMitreRightAllowed; }
			set { dMitreRightAllowed = value; }
		}

		/// <summary>
		/// Gets or sets the left mitre info.
		/// </summary>
		public Wall.WallMitreInfo MitreInfoLeft
		{
			get { return dMitreLeftMitreInfo; }
			set { dMitreLeftMitreInfo = value; }
		}

		/// <summary>
		/// Gets or sets the right mitre info.
		/// </summary>
		public Wall.WallMitreInfo MitreInfoRight
		{
			get { return dMitreRightMitreInfo; }
			set { dMitreRightMitreInfo = value; }
		}

		/// <summary>
		/// Gets the disable state of the rabbet feature.
		/// </summary>
		public bool RabbetDisabled
		{
			get { return dRabbetDisabled; }
		}

		/// <summary>
		/// Gets or sets the rabbet type.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strRabbetType", AssignablePropertyType.SpecializedWithDependencies)]
		public RabbetType RabbetType
		{
			get { return dRabbetType; }
			set { dRabbetType = value; }
		}

		/// <summary>
		/// Gets or sets the rabbet depth.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strRabbetDepth", AssignablePropertyType.SpecializedWithDependencies)]
		public double RabbetDepth
		{
			get { return dRabbetDepth; }
			set { dRabbetDepth = value; }
		}

		/// <summary>
		/// Gets or sets the rabbet top offset.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strRabbetTop", AssignablePropertyType.SpecializedWithDependencies)]
		public double RabbetTop
		{
			get { return dRabbetTop; }
			set { dRabbetTop = value; }
		}

		/// <summary>
		/// Gets or sets the rabbet left offset.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strRabbetLeft", AssignablePropertyType.SpecializedWithDependencies)]
		public double RabbetLeft
		{
			get { return dRabbetLeft; }
			set { dRabbetLeft = value; }
		}

		/// <summary>
		/// Gets or sets the rabbet right offset.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strRabbetRight", AssignablePropertyType.SpecializedWithDependencies)]
		public double RabbetRight
		{
			get { return dRabbetRight; }
			set { dRabbetRight = value; }
		}

		/// <summary>
		/// Gets or sets the rabbet bottom offset.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strRabbetBottom", AssignablePropertyType.SpecializedWithDependencies)]
		public double RabbetBottom
		{
			get { return dRabbetBottom; }
			set { dRabbetBottom = value; }
		}

		#endregion

		#region internal methods -----------------------------------------------

		/// <summary>
		/// Modifies the given contour.
		/// </summary>
		/// <param name="contour">Contour in x and y direction.</param>
		internal void ApplyRabbet(Poly2 contour)
		{
			// With no edges there is nothing to move.
			if (contour.EdgeCount < 1)
			{
				return;
			}
			// Each edge will move according to the rabbet orientation given by its normal.
			Line2 edge = new Line2();
			// One distance per edge, in edge order, as MoveEdgesParallelEx takes them.
			double[] dist = new double[contour.EdgeCount];
			for (int i = 0; i < contour.EdgeCount; ++i)
			{
				contour.GetEdge(i, edge);
				double x = edge.p2.x - edge.p1.x;
				double y = edge.p2.y - edge.p1.y;
				if ((x < 0.0 && y > 0.0 && y > Util.Abs(x))
					|| (x >= 0.0 && y > 0.0 && y > x))
				{
					dist[i] = dRabbetLeft;
				}
				else if ((x > 0.0 && y > 0.0 && x > y)
					|| (x > 0.0 && y <= 0.0 && x > Util.Abs(y)))
				{
					dist[i] = dRabbetTop;
				}
				else if ((x > 0.0 && y < 0.0 && x < Util.Abs(y))
					|| (x <= 0.0 && y < 0.0 && Util.Abs(x) < Util.Abs(y)))
				{
					dist[i] = dRabbetRight;
				}
				else
				{
					dist[i] = dRabbetBottom;
				}
			}
			contour.MoveEdgesParallelEx(dist);
		}

		/// <summary>
		/// Modifies the given contour.
		/// </summary>
		/// <param name="contour">Contour in x and y direction.</param>
		/// <param name="horizontal">True if the width is horizontal, false if it is vertical.</param>
		/// <param name="depth0">Depth of the wall.</param>
		/// <param name="depth">Depth of the opening.</param>
		internal void ApplyMitreToContour(Poly2 contour, bool horizontal, double depth0, double depth)
		{
			// With no edges the outline stays as given.
			if (contour.EdgeCount < 1)
			{
				return;
			}
			double dxs = 0.0;
			double dxe = 0.0;
			// A missing mitre info leaves that side's offset at 0, so the side moves only to the
			// bounding box edge.
			if (dMitreLeftMitreInfo != null)
			{
				// The first argument is the opening depth only when the width runs horizontally,
				// and 0 otherwise.
				dxs = dMitreLeftMitreInfo.GetMitreOffset(horizontal ? depth : 0.0, depth0, depth);
			}
			if (dMitreRightMitreInfo != null)
			{
				dxe = dMitreRightMitreInfo.GetMitreOffset(horizontal ? depth : 0.0, depth0, depth);
			}

			// The bounding box is taken before any point moves, so every side snaps to the same
			// original extent plus its offset.
			BBox2 box = contour.GetBBox();
			// Modify start and end x by the mitre offsets.
			box.min.x += dxs;
			box.max.x += dxe;
			// Points are changed in place while looping, so a later edge sees x values already
			// moved by earlier edges; only its y difference decides its side.
			for (int i = 0; i < contour.PointCount; ++i)
			{
				// Wraps to point 0, so the closing edge from the last point is handled too.
				int j = (i + 1) % contour.PointCount;
				double x = contour.Points[j].x - contour.Points[i].x;
				double y = contour.Points[j].y - contour.Points[i].y;
				// Edges with unchanged y without interest for horizontal mitre.
				if (Util.NearZero(y, 0.0001))
				{
					continue;
				}
				// Every edge going up, whatever its x direction, counts as the left side; every
				// edge going down counts as the right side.
				if ((x < 0.0 && y > 0.0) || (x >= 0.0 && y > 0.0))
				{
					// Contour on the left side.
					contour.Points[i].x = box.min.x;
					contour.Points[j].x = box.min.x;
				}
				else if ((x > 0.0 && y < 0.0) || (x <= 0.0 && y < 0.0))
				{
					// Contour on the right side.
					contour.Points[i].x = box.max.x;
					contour.Points[j].x = box.max.x;
				}
			}
		}

		/// <summary>
		/// Modifies the given 3d contour.
		/// </summary>
		/// <param name="contour">Contour in x and z direction.</param>
		internal void ApplyMitreToTopViewPoly(Poly3 contour)
		{
			if (contour.EdgeCount < 1)
			{
				return;
			}
			// The box is taken once before points move; left and right sides are split by x sign,
			// so the outline is expected to straddle x = 0.
			CyMath.Geo3D.BBox3 box = contour.GetBBox();
			for (int i = 0; i < contour.PointCount; ++i)
			{
				// Depth is measured from the box minimum in y; GetMitreOffset gets the remaining
				// depth, e.g. 0.3 for a point 0.1 above a 0.4 box.
				double depth = contour.Points[i].y - box.min.y;
				if (contour.Points[i].x < 0.0)
				{
					// Without mitre info a point keeps its x and is not snapped to the box edge.
					if (dMitreLeftMitreInfo != null)
					{
						// The rabbet depth is passed as the wall depth argument here, unlike the
						// 2D overload, which takes it from its caller.
						double dx = dMitreLeftMitreInfo.GetMitreOffset(box.Depth - depth, dRabbetDepth, box.Depth);
						contour.Points[i].x = box.min.x + dx;
					}
				}
				else
				{
					if (dMitreRightMitreInfo != null)
					{
						double dx = dMitreRightMitreInfo.GetMitreOffset(box.Depth - depth, dRabbetDepth, box.Depth);
						contour.Points[i].x = box.max.x + dx;
					}
				}
			}
		}

		/// <summary>
		/// Corrects the rabbet value.
		/// </summary>
		/// <param name="width">Current width.</param>
		internal void UpdateParentDepth(double width)
		{
			// Types other than Inside and Outside, such as None, leave the depth untouched.
			switch (dRabbetType)
			{
				case RabbetType.Inside:
					{
						// The upper bound is applied first, so when width is below the minimum the
						// result is the minimum, e.g. width 0.0005 gives 0.001.
						if (dRabbetDepth > width)
						{
							dRabbetDepth = width;
						}
						if (dRabbetDepth < dMinRabbetDepth)
						{
							dRabbetDepth = dMinRabbetDepth;
						}
						break;
					}
				case RabbetType.Outside:
					{
						// Keeps at least the minimum of the width beyond the rabbet, e.g. width
						// 0.2 caps the depth at 0.199; for a width under the minimum the later
						// check makes it 0.
						if (dRabbetDepth > width - dMinRabbetDepth)
						{
							dRabbetDepth = width - dMinRabbetDepth;
						}
						if (dRabbetDepth < 0.0)
						{
							dRabbetDepth = 0.0;
						}
						break;
					}
			}
		}

		#endregion

		#region private methods ------------------------------------------------

		/// <summary>
		/// Makes a deep copy of the values to the specified destination.
		/// </summary>
		/// <param name="destination">Destination object.</param>
		private void CopyDeepTo(BaseOpeningProperties destination)
		{
			BaseOpeningProperties d = destination;

			d.dMitreDisabled = dMitreDisabled;
			d.dMitreLeftAllowed = dMitreLeftAllowed;
			d.dMitreRightAllowed = dMitreRightAllowed;
			// An existing destination instance is reused and filled rather than replaced, so
			// references already held to it stay valid.
			if (dMitreLeftMitreInfo != null)
			{
				if (d.dMitreLeftMitreInfo == null)
				{
					d.dMitreLeftMitreInfo = new Wall.WallMitreInfo(dMitreLeftMitreInfo);
				}
				else
				{
					d.dMitreLeftMitreInfo.CopyValuesFrom(dMitreLeftMitreInfo);
				}
			}
			else
			{
				// A null source side clears the destination, so the copy matches exactly.
				d.dMitreLeftMitreInfo = null;
			}
			if (dMitreRightMitreInfo != null)
			{
				if (d.dMitreRightMitreInfo == null)
				{
					d.dMitreRightMitreInfo = new Wall.WallMitreInfo(dMitreRightMitreInfo);
				}
				else
				{
					d.dMitreRightMitreInfo.CopyValuesFrom(dMitreRightMitreInfo);
				}
			}
			else
			{
				d.dMitreRightMitreInfo = null;
			}
			d.dRabbetDisabled = dRabbetDisabled;
			d.dRabbetType = dRabbetType;
			d.dRabbetDepth = dRabbetDepth;
			d.dRabbetTop = dRabbetTop;
			d.dRabbetLeft = dRabbetLeft;
			d.dRabbetRight = dRabbetRight;
			d.dRabbetBottom = dRabbetBottom;
		}

		/// <summary>
		/// Initializes the object.
		/// </summary>
		/// <param name="updateValues">True if update of defaults has to be done.</param>
		private void Initialize(bool updateValues)
		{
			// Check Roof window exception.
			if (base.BaseObjectType == typeof(BaseRoofWindow))
			{
				dMitreDisabled = true;
				dRabbetDisabled = true;
				if (updateValues)
				{
					dMitreLeftAllowed = false;
					dMitreRightAllowed = false;
					dRabbetType = RabbetType.None;
					dRabbetDepth = 0.0;
				}
			}
		}

		#endregion
	}
}
