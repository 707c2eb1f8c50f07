/*
 * Holds the settings of a dormer: its type, widths, Prick, rung limit, eaves and overhang options,
 * wall visibility, and its position on a parent roof section. It also keeps a shape creator object
 * that matches the type, built by CreateDormerShape in every constructor, after copying, after
 * reading defaults and when Typ is set. Values move through the copy methods, versioned binary
 * serialization and configuration defaults. The dialog preview builds a BaseDormer from these
 * settings and redraws it. The first three roof sections serve as front, left and right, and the
 * placement methods move their reference edges into the parent section's frame.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.Preview;

namespace Torvolio.CaltaRa.Elements.Roof
{
	[Serializable]
	[ClassVersion(10)]
	public class DormerBaseProperties : RoofStyleBaseProperties, ICyDialogPageProvider, ICyDialogPreviewProvider
	{
		/// <summary>
		/// Creator for the current dormer type; it is replaced by CreateDormerShape each time
		/// dormerType is assigned.
		/// </summary>
		private DormerBaseCreator dormerShape;

		private eDormerTypes dormerType;

		private bool withWidthTop = false;

		private bool cappedWing = false;

		private double width = 3.0;

		private double widthTop = 3.0;

		private double prick = 1.0;

		private bool eavesBreak = false;

		private double maxRungPrick = 0.001;

		private double sideOverhang = 0.2;

		/// <summary>
		/// Offset applied before the rotation onto the parent edge in UpdateReferenceEdges;
		/// SetLocalPosition sets its x along that edge.
		/// </summary>
		private Vector2 localPos = null;

		private bool showSideWalls = true;

		private bool showFrontWall = true;

		/// <summary>
		/// The section this dormer sits on; CopyDormerValues shares it by reference rather than
		/// copying it.
		/// </summary>
		private RoofSection parentRoofSection = null;

		/// <summary>
		/// Current data version; the constructors and GetObjectData write the same value 10 into
		/// DataVersion.
		/// </summary>
		private const int VERSION = 10;

		/// <summary>
		/// Uses BaseDormer as the element type.
		/// </summary>
		public DormerBaseProperties(eDormerTypes typ)
			: this(typ, typeof(BaseDormer))
		{
		}

		public DormerBaseProperties(eDormerTypes typ, Type baseObjectType)
			: base(baseObjectType, (int)typ)
		{
			base.DataVersion = 10;
			base.preferedPageDialog = PageDialogType.Dialog;
			dormerType = typ;
			localPos = new Vector2();
			CreateDormerShape();
		}

		/// <summary>
		/// Copies localPosition into a new vector, so later changes to the caller's vector do not
		/// move the dormer.
		/// </summary>
		public DormerBaseProperties(eDormerTypes typ, RoofSection parentSection, Vector2 localPosition)
			: base(typeof(BaseDormer), (int)typ)
		{
			base.DataVersion = 10;
			base.preferedPageDialog = PageDialogType.Dialog;
			dormerType = typ;
			localPos = new Vector2(localPosition);
			parentRoofSection = parentSection;
			CreateDormerShape();
		}

		public DormerBaseProperties(DormerBaseProperties source)
			: base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source", "Trying to initialize a 'DormerBaseProperties' object using a null reference.");
			}
			CopyValuesFrom(source);
			CreateDormerShape();
		}

		/// <summary>
		/// Copies all values from source, then overrides type, position and parent section; the
		/// shape is built for the new type at the end.
		/// </summary>
		public DormerBaseProperties(DormerBaseProperties source, eDormerTypes typ, RoofSection parentSection, Vector2 localPosition)
			: base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source", "Trying to initialize a 'DormerBaseProperties' object using a null reference.");
			}
			CopyValuesFrom(source);
			dormerType = typ;
			localPos = new Vector2(localPosition);
			parentRoofSection = parentSection;
			CreateDormerShape();
		}

		/// <summary>
		/// Reads the keys written by GetObjectData. eavesBreak and sideOverhang are read only when
		/// DataVersion is above 0, and fall back to false and 0.2 when missing. The wall flags are
		/// read only above version 9. A failure in the outer block is swallowed, and fields not yet
		/// read keep their initializer values (localPos then stays null). The shape is built in
		/// every case.
		/// </summary>
		protected DormerBaseProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			try
			{
				localPos = (Vector2)info.GetValue("localPositin", typeof(Vector2));
				dormerType = (eDormerTypes)info.GetValue("typ", typeof(eDormerTypes));
				width = (double)info.GetValue("width", typeof(double));
				withWidthTop = (bool)info.GetValue("withWidthTop", typeof(bool));
				widthTop = (double)info.GetValue("widthTop", typeof(double));
				prick = (double)info.GetValue("prick", typeof(double));
				maxRungPrick = (double)info.GetValue("maxRungPrick", typeof(double));
				cappedWing = (bool)info.GetValue("cappedWing", typeof(bool));
				if (base.DataVersion > 0)
				{
					try
					{
						eavesBreak = (bool)info.GetValue("eavesBreak", typeof(bool));
					}
					catch
					{
						eavesBreak = false;
					}
					try
					{
						sideOverhang = (double)info.GetValue("sideOverhang", typeof(double));
					}
					catch
					{
						sideOverhang = 0.2;
					}
				}
				else
				{
					eavesBreak = false;
					sideOverhang = 0.2;
				}
				if (base.DataVersion > 9)
				{
					showFrontWall = info.GetBoolean("showFrontWall");
					showSideWalls = info.GetBoolean("showSideWalls");
				}
			}
			catch
			{
			}
			CreateDormerShape();
		}

		/// <summary>
		/// Links the left and right sections as each other's opposite. This happens only with
		/// exactly three sections and when the left one already has an opposite set.
		/// </summary>
		protected virtual void SetOpposides()
		{
			if (base.RoofSections.Count == 3 && SecLeft.OppositeSection != null)
			{
				SecLeft.OppositeSection = SecRight;
				SecRight.OppositeSection = SecLeft;
			}
		}

		/// <summary>
		/// Copies every dormer field from source into dormerProps. The shape is rebuilt right after
		/// the type is set and before the other values. localPos gets its own vector while the
		/// parent section is shared, and SetOpposides runs before the wall flags are copied.
		/// </summary>
		private static void CopyDormerValues(DormerBaseProperties dormerProps, DormerBaseProperties source)
		{
			dormerProps.dormerType = source.dormerType;
			dormerProps.CreateDormerShape();
			dormerProps.width = source.width;
			dormerProps.withWidthTop = source.withWidthTop;
			dormerProps.widthTop = source.widthTop;
			dormerProps.localPos = new Vector2(source.localPos);
			dormerProps.prick = source.prick;
			dormerProps.maxRungPrick = source.maxRungPrick;
			dormerProps.parentRoofSection = source.parentRoofSection;
			dormerProps.cappedWing = source.cappedWing;
			dormerProps.eavesBreak = source.eavesBreak;
			dormerProps.sideOverhang = source.sideOverhang;
			dormerProps.SetOpposides();
			dormerProps.showFrontWall = source.showFrontWall;
			dormerProps.showSideWalls = source.showSideWalls;
		}

		/// <summary>
		/// Copying onto itself does nothing, and a destination of another type throws. Base values
		/// are copied first, then the dormer values.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this)
			{
				return;
			}
			DormerBaseProperties dormerBaseProperties = destination as DormerBaseProperties;
			if (!(destination is DormerBaseProperties))
			{
				throw new BaseArgumentException("Parameter 'destination' is not of type 'DormerBaseProperties'.");
			}
			base.CopyValuesTo(destination);
			CopyDormerValues(dormerBaseProperties, this);
		}

		public override void CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			if (source == this)
			{
				return;
			}
			DormerBaseProperties dormerBaseProperties = source as DormerBaseProperties;
			if (dormerBaseProperties == null)
			{
				throw new BaseArgumentException("Parameter 'source' is not of type 'DormerBaseProperties'!");
			}
			base.CopyValuesFrom(source);
			CopyDormerValues(this, dormerBaseProperties);
		}

		/// <summary>
		/// Adds no pages itself; it raises the adding and added events so handlers can add pages,
		/// and returns true.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(eventArgs);
			FireAddedDialogPages(eventArgs);
			return true;
		}

		/// <summary>
		/// Assigning anything that is not an AECRoofElement stores null.
		/// </summary>
		public object PreviewObject
		{
			get
			{
				return _roofElem;
			}
			set
			{
				_roofElem = value as AECRoofElement;
			}
		}

		/// <summary>
		/// Does nothing without a preview control. The preview element is created once and reused,
		/// and each call clears the scene and adds a new visualization object.
		/// </summary>
		public virtual void CreatePreviewObject()
		{
			if (_preview3D != null)
			{
				if (_roofElem == null)
				{
					_roofElem = new BaseDormer(this);
					_preview3D.Tag = _roofElem;
				}
				_preview3D.Scene.ClearScene();
				_preview3D.Scene.AddObject(_roofElem.CreateVisualizationObject());
				_preview3D.ShowAll();
			}
		}

		/// <summary>
		/// Unlike CreatePreviewObject, an existing element first receives the current values
		/// through ApplyDataToObject, and Refresh is called instead of ShowAll. Errors are logged
		/// at debug level only.
		/// </summary>
		public virtual void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			try
			{
				if (_preview3D != null)
				{
					if (_roofElem == null)
					{
						_roofElem = new BaseDormer(this);
						_preview3D.Tag = _roofElem;
					}
					else
					{
						_roofElem.ApplyDataToObject(this, eventArgs);
					}
					_preview3D.Scene.ClearScene();
					_preview3D.Scene.AddObject(_roofElem.CreateVisualizationObject());
					_preview3D.Refresh();
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, "UpdatePreviewObject", e.Message, LoggingType.Debug);
			}
		}

		/// <summary>
		/// Each missing or null option falls back to the field's initializer value: type Shed,
		/// width 3.0, widthTop 3.0, Prick 1.0, maxRungPrick 0.001, overhang 0.2, and false for the
		/// flags. The shape is rebuilt right after the type is read. Without a config category no
		/// field changes, and true is still returned.
		/// </summary>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			base.ReadDefaults(eventArgs);
			Torvolio.PrilaZo.Configuration.CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory != null)
			{
				Torvolio.PrilaZo.Configuration.CyConfigOption cyConfigOption = configCategory.Options["Typ"];
				if (cyConfigOption != null && cyConfigOption.Value != null)
				{
					dormerType = (eDormerTypes)cyConfigOption.Value;
				}
				else
				{
					dormerType = eDormerTypes.Shed;
				}
				CreateDormerShape();
				cyConfigOption = configCategory.Options["Width"];
				if (cyConfigOption != null && cyConfigOption.Value != null)
				{
					width = (double)cyConfigOption.Value;
				}
				else
				{
					width = 3.0;
				}
				cyConfigOption = configCategory.Options["WithWidthTop"];
				if (cyConfigOption != null && cyConfigOption.Value != null)
				{
					withWidthTop = (bool)cyConfigOption.Value;
				}
				else
				{
					withWidthTop = false;
				}
				cyConfigOption = configCategory.Options["WidthTop"];
				if (cyConfigOption != null && cyConfigOption.Value != null)
				{
					widthTop = (double)cyConfigOption.Value;
				}
				else
				{
					widthTop = 3.0;
				}
				cyConfigOption = configCategory.Options["Prick"];
				if (cyConfigOption != null && cyConfigOption.Value != null)
				{
					prick = (double)cyConfigOption.Value;
				}
				else
				{
					prick = 1.0;
				}
				cyConfigOption = configCategory.Options["CappedWing"];
				if (cyConfigOption != null && cyConfigOption.Value != null)
				{
					cappedWing = (bool)cyConfigOption.Value;
				}
				else
				{
					cappedWing = false;
				}
				cyConfigOption = configCategory.Options["MaxRungPrick"];
				if (cyConfigOption != null && cyConfigOption.Value != null)
				{
					maxRungPrick = (double)cyConfigOption.Value;
				}
				else
				{
					maxRungPrick = 0.001;
				}
				cyConfigOption = configCategory.Options["EavesBreak"];
				if (cyConfigOption != null && cyConfigOption.Value != null)
				{
					eavesBreak = (bool)cyConfigOption.Value;
				}
				else
				{
					eavesBreak = false;
				}
				cyConfigOption = configCategory.Options["SideOverhang"];
				if (cyConfigOption != null && cyConfigOption.Value != null)
				{
					sideOverhang = (double)cyConfigOption.Value;
				}
				else
				{
					sideOverhang = 0.2;
				}
				// The wall flags are read through GetValue with true as the default.
				showSideWalls = configCategory.GetValue<bool>("showSideWalls", true);
				showFrontWall = configCategory.GetValue<bool>("showFrontWall", true);
			}
			return true;
		}

		/// <summary>
		/// Options are fetched with a second argument of true, and a null option is skipped. The
		/// keys written here are the same ones ReadDefaults reads.
		/// </summary>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			base.WriteDefaults(eventArgs);
			Torvolio.PrilaZo.Configuration.CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory != null)
			{
				Torvolio.PrilaZo.Configuration.CyConfigOption cyConfigOption = configCategory.Options["Typ", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = dormerType;
				}
				cyConfigOption = configCategory.Options["Width", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = width;
				}
				cyConfigOption = configCategory.Options["WithWidthTop", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = withWidthTop;
				}
				cyConfigOption = configCategory.Options["WidthTop", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = widthTop;
				}
				cyConfigOption = configCategory.Options["Prick", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = prick;
				}
				cyConfigOption = configCategory.Options["CappedWing", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = cappedWing;
				}
				cyConfigOption = configCategory.Options["MaxRungPrick", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = maxRungPrick;
				}
				cyConfigOption = configCategory.Options["EavesBreak", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = eavesBreak;
				}
				cyConfigOption = configCategory.Options["SideOverhang", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = sideOverhang;
				}
				configCategory.SetValue("showSideWalls", showSideWalls);
				configCategory.SetValue("showFrontWall", showFrontWall);
			}
			return true;
		}

		public override object Clone()
		{
			return new DormerBaseProperties(this);
		}

		/// <summary>
		/// Sets DataVersion to 10 before the base call. The keys added here match those the
		/// deserialization constructor reads, including the wall flags it reads only above version
		/// 9.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.DataVersion = 10;
			base.GetObjectData(info, context);
			info.AddValue("localPositin", localPos);
			info.AddValue("typ", dormerType);
			info.AddValue("width", width);
			info.AddValue("withWidthTop", withWidthTop);
			info.AddValue("widthTop", widthTop);
			info.AddValue("prick", prick);
			info.AddValue("maxRungPrick", maxRungPrick);
			info.AddValue("cappedWing", cappedWing);
			info.AddValue("eavesBreak", eavesBreak);
			info.AddValue("sideOverhang", sideOverhang);
			info.AddValue("showSideWalls", showSideWalls);
			info.AddValue("showFrontWall", showFrontWall);
		}

		/// <summary>
		/// Picks the creator class for the type; any type not listed falls to
		/// DormerBaseCreatorFLAT.
		/// </summary>
		private void CreateDormerShape()
		{
			switch (dormerType)
			{
			case eDormerTypes.Shed:
				dormerShape = new ae.RoofDormerPropertiesLambda(this);
				break;
			case eDormerTypes.Eyebrow:
				dormerShape = new DormerBaseCreatorEYEBROW(this);
				break;
			case eDormerTypes.Trapezoidal:
				dormerShape = new ae.RoofDormerPropertiesMu(this);
				break;
			case eDormerTypes.Arc:
				dormerShape = new DormerBaseCreatorARC(this);
				break;
			case eDormerTypes.Hip:
				dormerShape = new ae.RoofDormerPropertiesGamma(this);
				break;
			case eDormerTypes.Triangle:
				dormerShape = new ae.RoofDormerPropertiesNu(this);
				break;
			default:
				dormerShape = new DormerBaseCreatorFLAT(this);
				break;
			}
		}

		/// <summary>
		/// Returns how far the parent roof's default inferior purlin support height differs from
		/// 0.5. E.g. 0.65 gives about 0.15, and values near 0.5 give 0. Without a parent section, a
		/// parent BaseRoof or roof props, the offset is 0.
		/// </summary>
		private double GetPurlinHeightOffset()
		{
			if (ParentSection == null)
			{
				return 0.0;
			}
			if (!(ParentSection.ParentObject is BaseRoof baseRoof))
			{
				return 0.0;
			}
			RoofStyleBaseProperties roofProps = baseRoof.RoofProps;
			if (roofProps == null)
			{
				return 0.0;
			}
			if (Util.NearEqual(roofProps.DefaultSection.InferiorPurlin.SuppHeight, 0.5))
			{
				return 0.0;
			}
			return roofProps.DefaultSection.InferiorPurlin.SuppHeight - 0.5;
		}

		/// <summary>
		/// Runs the creator's steps in this order: create sections with the purlin offset, set up
		/// wall infos, insert template sections. Any exception is logged and reported as false.
		/// </summary>
		internal bool InitSections()
		{
			try
			{
				dormerShape.CreateSections(GetPurlinHeightOffset());
				dormerShape.InitWallInfos();
				dormerShape.InsertTemplateSections();
				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// Passes the distance to the creator. Errors are logged at debug level and give 0.
		/// </summary>
		internal double TestAndChangeTheZLevel(double distance)
		{
			try
			{
				return dormerShape._moveDormerZ(distance);
			}
			catch (Exception e)
			{
				Logging.Log(this, "TestAndChangeTheZLevel", e.Message, LoggingType.Debug);
				return 0.0;
			}
		}

		/// <summary>
		/// Builds reference edges in local coordinates. The front edge runs along x from 0 to
		/// Width, the left edge from (0,1) to the origin, and the right edge from (Width,0) to
		/// (Width,1). Every section's edge, including any beyond the first three, then goes through
		/// one transform built from the local offset, a Z rotation by the negated angle of
		/// newCoordinates, and a move to its start point. Needs at least three sections, since
		/// SecFront, SecLeft and SecRight are null otherwise.
		/// </summary>
		internal void UpdateReferenceEdges(Line3 newCoordinates)
		{
			Vector3 v = newCoordinates.p2 - newCoordinates.p1;
			Matrix34 transform = Matrix34.Translation(localPos.x, localPos.y, 0.0) * Matrix34.RotationZ(-Util.Atan2(v.y, v.x)) * Matrix34.Translation(newCoordinates.p1.x, newCoordinates.p1.y, newCoordinates.p1.z);
			SecFront.ReferenceEdge = new Line3(0.0, 0.0, 0.0, Width, 0.0, 0.0);
			SecLeft.ReferenceEdge = new Line3(0.0, 1.0, 0.0, 0.0, 0.0, 0.0);
			SecRight.ReferenceEdge = new Line3(Width, 0.0, 0.0, Width, 1.0, 0.0);
			foreach (RoofSection roofSection in base.RoofSections)
			{
				roofSection.ReferenceEdge.p1 = transform.MultPoint(roofSection.ReferenceEdge.p1);
				roofSection.ReferenceEdge.p2 = transform.MultPoint(roofSection.ReferenceEdge.p2);
			}
		}

		/// <summary>
		/// Places the dormer along the parent section's reference edge: its middle at the given
		/// share of the edge length (0.5: the middle of the edge); the distance from the edge is
		/// kept. The section reference edges are placed again.
		/// </summary>
		internal void SetLocalPosition(double relativePosition)
		{
			Line3 edge = ParentSection.ReferenceEdge;
			// E.g. edge length 10, Width 3 and position 0.5 give x = 3.5, so the dormer spans 3.5
			// to 6.5 along the edge.
			localPos.x = relativePosition * edge.Length - 0.5 * Width;
			UpdateReferenceEdges(edge);
		}

		public RoofSection ParentSection
		{
			get
			{
				return parentRoofSection;
			}
			set
			{
				parentRoofSection = value;
			}
		}

		/// <summary>
		/// Moves every section's inferior purlin support height and every crease height by deltaH;
		/// a negative deltaH lowers them.
		/// </summary>
		public void OnDisplaceRoof(double deltaH)
		{
			foreach (RoofSection roofSection in base.RoofSections)
			{
				roofSection.InferiorPurlin.SuppHeight += deltaH;
				foreach (RoofCrease roofCrease in roofSection.RoofCreases)
				{
					roofCrease.Height += deltaH;
				}
			}
		}

		public RoofSectionList TemplateRoofSections
		{
			get
			{
				return base.RoofSections;
			}
		}

		/// <summary>
		/// Null when there is no parent section, when the parent is not a BaseRoof, or when its
		/// props are not RoofStyleProperties.
		/// </summary>
		public RoofStyleProperties ParentRoofProperties
		{
			get
			{
				if (ParentSection != null && ParentSection.ParentObject is BaseRoof baseRoof)
				{
					return baseRoof.RoofProps as RoofStyleProperties;
				}
				return null;
			}
		}

		public double Width
		{
			get
			{
				return width;
			}
			set
			{
				width = value;
			}
		}

		public bool WithWidthTop
		{
			get
			{
				return withWidthTop;
			}
			set
			{
				withWidthTop = value;
			}
		}

		public double WidthTop
		{
			get
			{
				return widthTop;
			}
			set
			{
				widthTop = value;
			}
		}

		public bool CappedWing
		{
			get
			{
				return cappedWing;
			}
			set
			{
				cappedWing = value;
			}
		}

		/// <summary>
		/// Setting the type rebuilds the shape creator at once, replacing the old one.
		/// </summary>
		public eDormerTypes Typ
		{
			get
			{
				return dormerType;
			}
			set
			{
				dormerType = value;
				CreateDormerShape();
			}
		}

		public Vector2 LocalPosition
		{
			get
			{
				return localPos;
			}
			set
			{
				localPos = value;
			}
		}

		/// <summary>
		/// Front, left and right are the sections at positions 0, 1 and 2. With too few sections
		/// the getter returns null and the setter does nothing.
		/// </summary>
		public RoofSection SecFront
		{
			get
			{
				RoofSectionList roofSections = RoofSections;
				if (roofSections != null && roofSections.Count > 0)
				{
					return roofSections[0];
				}
				return null;
			}
			set
			{
				RoofSectionList roofSections = RoofSections;
				if (roofSections != null && roofSections.Count > 0)
				{
					roofSections[0] = value;
				}
			}
		}

		public RoofSection SecLeft
		{
			get
			{
				RoofSectionList roofSections = RoofSections;
				if (roofSections != null && roofSections.Count > 1)
				{
					return roofSections[1];
				}
				return null;
			}
			set
			{
				RoofSectionList roofSections = RoofSections;
				if (roofSections != null && roofSections.Count > 1)
				{
					roofSections[1] = value;
				}
			}
		}

		public RoofSection SecRight
		{
			get
			{
				RoofSectionList roofSections = RoofSections;
				if (roofSections != null && roofSections.Count > 2)
				{
					return roofSections[2];
				}
				return null;
			}
			set
			{
				RoofSectionList roofSections = RoofSections;
				if (roofSections != null && roofSections.Count > 2)
				{
					roofSections[2] = value;
				}
			}
		}

		public double Prick
		{
			get
			{
				return prick;
			}
			set
			{
				prick = value;
			}
		}

		public double MaxRungPrick
		{
			get
			{
				return maxRungPrick;
			}
			set
			{
				maxRungPrick = value;
			}
		}

		internal DormerBaseCreator DormerShape
		{
			get
			{
				return dormerShape;
			}
		}

		public bool EavesBreak
		{
			get
			{
				return eavesBreak;
			}
			set
			{
				eavesBreak = value;
			}
		}

		public double SideOverhang
		{
			get
			{
				return sideOverhang;
			}
			set
			{
				sideOverhang = value;
			}
		}

		public bool ShowFrontWall
		{
			get
			{
				return showFrontWall;
			}
			set
			{
				showFrontWall = value;
			}
		}

		public bool ShowSideWalls
		{
			get
			{
				return showSideWalls;
			}
			set
			{
				showSideWalls = value;
			}
		}

		/// <summary>
		/// Selects the dialog page and preview material of the section under the picked node. The
		/// tag comes from the picked subnode or, if that is null, from its parent. Only a SolidObj
		/// tagged with a RoofSection of a BaseDormer is handled. The section's index in that
		/// dormer's list picks the matching entry in this object's list, so both lists must share
		/// an order. Exceptions are logged.
		/// </summary>
		internal override void Preview3D_ObjectPicked(object sender, IObjectPickedEventArgs args)
		{
			try
			{
				if (!(sender is TorvolioPreview torvolioPreview) || args == null || args.SubNode == null)
				{
					return;
				}
				object obj = args.SubNode.Tag;
				if (obj == null && args.SubNode.Parent != null)
				{
					obj = args.SubNode.Parent.Tag;
				}
				if (obj != null && torvolioPreview.Tag is AECRoofElement)
				{
					AECRoofElement roofElement = torvolioPreview.Tag as AECRoofElement;
					if (obj is SolidObj solidObj && solidObj.Tag is RoofSection roofSection && roofSection.ParentObject is BaseDormer baseDormer)
					{
						int index = baseDormer.RoofProps.RoofSections.IndexOf(roofSection);
						if (index >= 0)
						{
							if (RoofSections[index].DialogPage != null)
							{
								RoofSections[index].DialogPage.PageNode.DialogPageContainer.SelectedPageNode = RoofSections[index].DialogPage.PageNode;
							}
							roofElement.PreviewSetCurrentMaterial(index);
							Preview3D.Redraw();
						}
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Clicks in the preview are ignored; only picks are handled.
		/// </summary>
		internal override void Preview3D_ObjectClicked(object sender, IObjectPickedEventArgs args)
		{
		}
	}
}
