/*
 * Stores the settings of a grid of fields inside a surface outline (element size, gaps, alignment,
 * averaging, profile paths, texture) and uses them to build and adjust the grid element reached
 * through Parent. BuildCrossGrid derives row and column counts and edge sizes from the outline's
 * local bounding box. It creates or reuses row elements, whose GridField objects are the primary
 * data, and clips every field against the outline and its openings in UpdateFieldSurfaces.
 * UpdateColumns then rebuilds the column elements as lists of those same fields. Rows stack upward
 * from the box bottom and fields run left to right, and ReDimCrossGrid, the ResizeAll methods and
 * AppendRow keep that order when one row or column changes size. Settings travel through binary
 * serialization, config defaults and CopyValuesTo or the copy constructor, each with its own list
 * of fields or keys.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CaltaRa.Elements.Surfaces;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using static Torvolio.CyCore.Document;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using RTC = Torvolio.CyCore.ResourceHelper;


namespace Torvolio.CaltaRa.Elements.Grids
{
	/// <summary>
	/// Row elements own the GridField objects, and column elements only collect references to the
	/// same fields, so a change to a field shows in both. Materials are expected in creation order:
	/// the grid's own first, then one read by rows (index 1) and one by columns (index 2).
	/// </summary>
	[Serializable]
	public class BaseGridProperties : BaseSurfaceProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// Filled by CreateDefaultMaterials with one scaling transform per material it tries to
		/// create; readonly, so it is never replaced.
		/// </summary>
		private readonly Torvolio.CyMath.Collections.Transform3DList textureTransformList = new Torvolio.CyMath.Collections.Transform3DList();

		/// <summary>
		/// Two horizontal gaps. When these serve as column borders, UpdateFieldSurfaces adds index
		/// 0 to a field's left edge and subtracts index 1 from its right edge. BuildCrossGrid hands
		/// this same array instance to new columns, and CopyGridValuesTo shares it with the
		/// destination, so editing an element in place reaches every holder, while assigning a new
		/// array does not.
		/// </summary>
		private double[] elementDistanceX = new double[] { 0d, 0.02d };

		/// <summary>
		/// Vertical counterpart: index 0 trims a field's bottom and index 1 its top, matching how
		/// row Borders are read. ReDimCrossGrid treats their sum as a leftover too small to need a
		/// new row.
		/// </summary>
		private double[] elementDistanceY = new double[] { 0d, 0.02d };

		/// <summary>
		/// Readonly so its identity stays fixed; the copy paths copy values into this instance, and
		/// only the deserializing constructor assigns a new one.
		/// </summary>
		private readonly HatchFillProperties elementFillProps = new HatchFillProperties(FillStyle.TransparentFill, Color.Transparent);

		/// <summary>
		/// Handled like elementFillProps: copied by value, serialized, and read and written with
		/// the defaults.
		/// </summary>
		private readonly LineProperties elementLineProps = new LineProperties(0f, Color.Black);

		/// <summary>
		/// The initializer (SteelBlue) differs from the ReadDefaults fallback (Blue).
		/// </summary>
		private Color cellColor = Color.SteelBlue;

		/// <summary>
		/// When set, BuildCrossGrid spreads equal columns over the whole width instead of
		/// full-pitch columns with alignment-driven edge columns.
		/// </summary>
		private bool averageGridX;

		private bool averageGridY;

		/// <summary>
		/// Chooses in BuildCrossGrid where the partial columns go: Center, Left, Right, or any
		/// other value, which splits the leftover into two equal edge columns.
		/// </summary>
		private GridAlignment alignmentX;

		/// <summary>
		/// Bottom puts the partial row at the top, Top puts it at the bottom, and any other value
		/// splits it over both ends, because row 0 is the lowest row.
		/// </summary>
		private GridAlignment alignmentY;

		private GridAlignment elementAlignmentX;

		private GridAlignment elementAlignmentY;

		/// <summary>
		/// Kept in the relative form produced by ProfileLoader; the ProfileFileH property converts
		/// to and from absolute paths.
		/// </summary>
		private string profileFileH;

		private string profileFileV;

		private bool useHorizontalProfiles;

		private bool useVerticalProfiles;

		/// <summary>
		/// Recomputed by UpdateColumns as the number of fields in StateDefined. It is also
		/// serialized and copied, so it reflects the last column update.
		/// </summary>
		private int activeFieldsCount;

		/// <summary>
		/// Image file path that BuildPictureFacade loads with new Bitmap(path) and slices across
		/// the fields.
		/// </summary>
		private string texture;

		private double parentDepth;

		/// <summary>
		/// When true, GetLocalContours keeps only each outline's first contour, so openings never
		/// reach the field clipping.
		/// </summary>
		private bool ignoreOpenings;

		/// <summary>
		/// Set by SetUpdateState when the element size changes and consumed by the parameterless
		/// BuildCrossGrid, which clears it. It is copied but not serialized, so a deserialized
		/// object starts with false.
		/// </summary>
		private bool rebuildElements;

		/// <summary>
		/// Net element height without gaps. The initializer here is 2, while ReadDefaults falls
		/// back to 1.
		/// </summary>
		private double elementHeight = 2d;

		/// <summary>
		/// Net element width without gaps; ResizeAllColumns recomputes it from a new gross width.
		/// </summary>
		private double elementWidth = 1d;

		private double elementDepth = 0.1d;

		public override Torvolio.CyMath.Collections.Transform3DList TextureTransformList
		{
			get
			{
				return this.textureTransformList;
			}
		}

		/// <summary>
		/// Returns and accepts the array itself, so edits made through it reach every object
		/// holding that array.
		/// </summary>
		public double[] ElementDistanceX
		{
			get
			{
				return this.elementDistanceX;
			}
			set
			{
				this.elementDistanceX = value;
			}
		}

		public double[] ElementDistanceY
		{
			get
			{
				return this.elementDistanceY;
			}
			set
			{
				this.elementDistanceY = value;
			}
		}

		public double ElementWidth
		{
			get
			{
				return this.elementWidth;
			}
			set
			{
				this.elementWidth = value;
			}
		}

		public double ElementHeight
		{
			get
			{
				return this.elementHeight;
			}
			set
			{
				this.elementHeight = value;
			}
		}

		/// <summary>
		/// Gross row pitch: net height plus both vertical gaps, e.g. 2 + 0 + 0.02 = 2.02 with the
		/// initial values. It throws if elementDistanceY has fewer than two entries.
		/// </summary>
		public double ElementHeightTotal
		{
			get
			{
				return this.elementHeight + this.elementDistanceY[0] + this.elementDistanceY[1];
			}
		}

		/// <summary>
		/// Gross column pitch, e.g. 1 + 0 + 0.02 = 1.02 with the initial values.
		/// </summary>
		public double ElementWidthTotal
		{
			get
			{
				return this.elementWidth + this.elementDistanceX[0] + this.elementDistanceX[1];
			}
		}

		public double ElementDepth
		{
			get
			{
				return this.elementDepth;
			}
			set
			{
				this.elementDepth = value;
			}
		}

		public bool AverageGridX
		{
			get
			{
				return this.averageGridX;
			}
			set
			{
				this.averageGridX = value;
			}
		}

		public bool AverageGridY
		{
			get
			{
				return this.averageGridY;
			}
			set
			{
				this.averageGridY = value;
			}
		}

		public GridAlignment AlignmentX
		{
			get
			{
				return this.alignmentX;
			}
			set
			{
				this.alignmentX = value;
			}
		}

		public GridAlignment AlignmentY
		{
			get
			{
				return this.alignmentY;
			}
			set
			{
				this.alignmentY = value;
			}
		}

		public GridAlignment ElementAlignmentX
		{
			get
			{
				return this.elementAlignmentX;
			}
			set
			{
				this.elementAlignmentX = value;
			}
		}

		public GridAlignment ElementAlignmentY
		{
			get
			{
				return this.elementAlignmentY;
			}
			set
			{
				this.elementAlignmentY = value;
			}
		}

		public Color CellColor
		{
			get
			{
				return this.cellColor;
			}
			set
			{
				this.cellColor = value;
			}
		}

		/// <summary>
		/// Get-only: callers change the fill settings through the returned instance.
		/// </summary>
		[AssignableProperty(typeof(RTC), "strElementFillProps", AssignablePropertyType.Neutral)]
		public HatchFillProperties ElementFillProps
		{
			get
			{
				return this.elementFillProps;
			}
		}

		/// <summary>
		/// The getter turns the stored relative path into an absolute one and returns empty for
		/// null or empty. The setter stores null or empty as given and otherwise stores the
		/// relative form. If ProfileLoader yields no relative path, the previous value is kept and
		/// the new one is dropped without notice.
		/// </summary>
		public string ProfileFileH
		{
			get
			{
				if (string.IsNullOrEmpty(this.profileFileH))
				{
					return string.Empty;
				}
				return ProfileLoader.GetAbsoluteProfilePath(this.profileFileH);
			}
			set
			{
				if (string.IsNullOrEmpty(value))
				{
					this.profileFileH = value;
					return;
				}
				string relativeProfilePath = ProfileLoader.GetRelativeProfilePath(value);
				if (!string.IsNullOrEmpty(relativeProfilePath))
				{
					this.profileFileH = relativeProfilePath;
				}
			}
		}

		/// <summary>
		/// Same conversion rules as ProfileFileH, applied to the vertical profile file.
		/// </summary>
		public string ProfileFileV
		{
			get
			{
				if (string.IsNullOrEmpty(this.profileFileV))
				{
					return string.Empty;
				}
				return ProfileLoader.GetAbsoluteProfilePath(this.profileFileV);
			}
			set
			{
				if (string.IsNullOrEmpty(value))
				{
					this.profileFileV = value;
					return;
				}
				string relativeProfilePath = ProfileLoader.GetRelativeProfilePath(value);
				if (!string.IsNullOrEmpty(relativeProfilePath))
				{
					this.profileFileV = relativeProfilePath;
				}
			}
		}

		/// <summary>
		/// Read-only; only UpdateColumns, deserialization and the copy paths change it.
		/// </summary>
		public int ActiveFieldsCount
		{
			get
			{
				return this.activeFieldsCount;
			}
		}

		public string Texture
		{
			get
			{
				return this.texture;
			}
			set
			{
				this.texture = value;
			}
		}

		public double ParentDepth
		{
			get
			{
				return this.parentDepth;
			}
			set
			{
				this.parentDepth = value;
			}
		}

		public bool IgnoreOpenings
		{
			get
			{
				return this.ignoreOpenings;
			}
			set
			{
				this.ignoreOpenings = value;
			}
		}

		public bool UseVerticalProfiles
		{
			get
			{
				return this.useVerticalProfiles;
			}
			set
			{
				this.useVerticalProfiles = value;
			}
		}

		public bool UseHorizontalProfiles
		{
			get
			{
				return this.useHorizontalProfiles;
			}
			set
			{
				this.useHorizontalProfiles = value;
			}
		}

		public bool RebuildElements
		{
			get
			{
				return this.rebuildElements;
			}
			set
			{
				this.rebuildElements = value;
			}
		}

		/// <summary>
		/// Copies the base values first, then copies the line and fill settings into this object's
		/// own instances rather than sharing the source's, and finally the plain grid values.
		/// Through CopyGridValuesTo the two distance arrays end up shared with the source.
		/// </summary>
		public BaseGridProperties(BaseGridProperties source)
			: base(source)
		{
			((CyDialogData)source.elementLineProps).CopyValuesTo((CyDialogData)this.elementLineProps);
			((CyDialogData)source.elementFillProps).CopyValuesTo((CyDialogData)this.elementFillProps);
			source.CopyGridValuesTo(this);
		}

		/// <summary>
		/// Passes null and false on to the base constructor; the grid fields keep their initializer
		/// values.
		/// </summary>
		public BaseGridProperties(Type type, int subType)
			: base(type, subType, null, false)
		{
		}

		/// <summary>
		/// Default settings registered for BaseGridElement with sub type 0.
		/// </summary>
		public BaseGridProperties()
			: this(typeof(BaseGridElement), 0)
		{
		}

		protected BaseGridProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// All reads sit in one try with an empty catch. If an entry is missing or has the
			// wrong type, the fields after it keep their initializer values and construction still
			// succeeds.
			try
			{
				this.elementDistanceX = (double[])info.GetValue("elementDistanceX", typeof(double[]));
				this.elementDistanceY = (double[])info.GetValue("elementDistanceY", typeof(double[]));
				this.elementWidth = info.GetDouble("elementWidth");
				this.elementHeight = info.GetDouble("elementHeight");
				this.elementDepth = info.GetDouble("elementDepth");
				this.averageGridX = info.GetBoolean("averageGridX");
				this.averageGridY = info.GetBoolean("averageGridY");
				this.alignmentX = (GridAlignment)info.GetInt32("alignmentX");
				this.alignmentY = (GridAlignment)info.GetInt32("alignmentY");
				this.elementAlignmentX = (GridAlignment)info.GetInt32("elementAlignmentX");
				this.elementAlignmentY = (GridAlignment)info.GetInt32("elementAlignmentY");
				this.cellColor = (Color)info.GetValue("cellColor", typeof(Color));
				// These readonly fields are replaced by the deserialized instances, unlike the
				// copy paths, which copy into the existing ones.
				this.elementLineProps = (LineProperties)info.GetValue("elementLineProps", typeof(LineProperties));
				this.elementFillProps = (HatchFillProperties)info.GetValue("elementFillProps", typeof(HatchFillProperties));
				this.profileFileH = info.GetString("profileFileH");
				this.profileFileV = info.GetString("profileFileV");
				this.activeFieldsCount = info.GetInt32("activeFieldsCount");
				// Optional entries are picked up by walking the enumerator, because GetValue would
				// throw for a missing name; unknown names are ignored.
				SerializationInfoEnumerator enumerator = info.GetEnumerator();
				while (enumerator.MoveNext())
				{
					switch (enumerator.Name)
					{
					case "texture":
						this.texture = (string)enumerator.Value;
						break;
					case "useHorizontalProfiles":
						this.useHorizontalProfiles = (bool)enumerator.Value;
						break;
					case "useVerticalProfiles":
						this.useVerticalProfiles = (bool)enumerator.Value;
						break;
					case "parentDepth":
						this.parentDepth = (double)enumerator.Value;
						break;
					case "ignoreOpenings":
						this.ignoreOpenings = (bool)enumerator.Value;
						break;
					}
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Throws for null or for a destination that is not a BaseGridProperties, and returns at
		/// once when given itself, so nothing is copied onto its own fields.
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
			BaseGridProperties baseGridProperties = destination as BaseGridProperties;
			if (baseGridProperties == null)
			{
				throw new BaseArgumentException("Parameter has not type 'SurfaceProperties'.", "destination");
			}
			// Base values first, then line and fill settings into the destination's existing
			// instances, then the grid fields through CopyGridValuesTo.
			base.CopyValuesTo(destination);
			((CyDialogData)this.elementLineProps).CopyValuesTo((CyDialogData)baseGridProperties.elementLineProps);
			((CyDialogData)this.elementFillProps).CopyValuesTo((CyDialogData)baseGridProperties.elementFillProps);
			this.CopyGridValuesTo(baseGridProperties);
		}

		/// <summary>
		/// Goes through the copy constructor, so the clone owns its line and fill objects but
		/// shares the distance arrays.
		/// </summary>
		public override object Clone()
		{
			return new BaseGridProperties(this);
		}

		/// <summary>
		/// Adds no pages of its own; it returns false only when args is null.
		/// </summary>
		public virtual bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Key names must match the deserializing constructor. rebuildElements and
		/// textureTransformList are not written here.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("elementDistanceX", this.elementDistanceX);
			info.AddValue("elementDistanceY", this.elementDistanceY);
			info.AddValue("elementHeight", this.elementHeight);
			info.AddValue("elementWidth", this.elementWidth);
			info.AddValue("elementDepth", this.elementDepth);
			info.AddValue("alignmentX", (int)this.alignmentX);
			info.AddValue("elementAlignmentX", (int)this.elementAlignmentX);
			info.AddValue("elementAlignmentY", (int)this.elementAlignmentY);
			info.AddValue("alignmentY", (int)this.alignmentY);
			info.AddValue("averageGridX", this.averageGridX);
			info.AddValue("averageGridY", this.averageGridY);
			info.AddValue("cellColor", this.cellColor);
			info.AddValue("elementFillProps", this.elementFillProps);
			info.AddValue("elementLineProps", this.elementLineProps);
			info.AddValue("profileFileH", this.profileFileH);
			info.AddValue("profileFileV", this.profileFileV);
			info.AddValue("activeFieldsCount", this.activeFieldsCount);
			info.AddValue("texture", this.texture);
			info.AddValue("useHorizontalProfiles", this.useHorizontalProfiles);
			info.AddValue("useVerticalProfiles", this.useVerticalProfiles);
			info.AddValue("parentDepth", this.parentDepth);
			info.AddValue("ignoreOpenings", this.ignoreOpenings);
		}

		/// <summary>
		/// Plain field assignment. Both distance arrays are assigned by reference, so source and
		/// destination hold the same arrays afterwards. Profile paths are copied in their stored
		/// relative form, bypassing the property conversion. Unlike GetObjectData, this also copies
		/// rebuildElements.
		/// </summary>
		private void CopyGridValuesTo(BaseGridProperties destination)
		{
			destination.elementDistanceX = this.elementDistanceX;
			destination.elementDistanceY = this.elementDistanceY;
			destination.elementHeight = this.elementHeight;
			destination.elementWidth = this.elementWidth;
			destination.elementDepth = this.elementDepth;
			destination.averageGridX = this.averageGridX;
			destination.averageGridY = this.averageGridY;
			destination.alignmentX = this.alignmentX;
			destination.alignmentY = this.alignmentY;
			destination.elementAlignmentX = this.elementAlignmentX;
			destination.elementAlignmentY = this.elementAlignmentY;
			destination.cellColor = this.cellColor;
			destination.profileFileH = this.profileFileH;
			destination.profileFileV = this.profileFileV;
			destination.activeFieldsCount = this.activeFieldsCount;
			destination.texture = this.texture;
			destination.useHorizontalProfiles = this.useHorizontalProfiles;
			destination.useVerticalProfiles = this.useVerticalProfiles;
			destination.parentDepth = this.parentDepth;
			destination.ignoreOpenings = this.ignoreOpenings;
			destination.rebuildElements = this.rebuildElements;
		}

		/// <summary>
		/// Refreshes every field's surfaces without changing the layout. The grid is taken out of
		/// the view manager, its openings and solid geometry are updated, each field is clipped
		/// again against the current local outline, and the visualization is recreated before the
		/// grid is reinserted. It differs from UpdateFieldPolys only by the UpdateOpenings call.
		/// </summary>
		internal void ewm()
		{
			BaseGridElement baseGridElement = base.Parent as BaseGridElement;
			if (baseGridElement == null)
			{
				return;
			}
			baseGridElement.Document.ViewManRemove(baseGridElement, false);
			baseGridElement.UpdateOpenings(false);
			baseGridElement.ConstructSolidGeometry();
			// The local contours do not depend on the field, so one list is built and shared by
			// all fields.
			Poly3ExList transformedContours = this.GetLocalContours(baseGridElement);
			foreach (BaseGridRowElement current in baseGridElement.Rows)
			{
				foreach (GridField current2 in current.Fields.GridFields)
				{
					this.UpdateFieldSurfaces(current2, transformedContours);
				}
			}
			baseGridElement.CreateVisualizationObject();
			baseGridElement.Document.ViewManInsert(baseGridElement, false);
		}

		/// <summary>
		/// Restacks rows from the bottom of the grid box and fields from its left edge, using each
		/// row's RealHeight and each field's current width, so the centers line up again after
		/// sizes change. Example: with box min y 0 and row heights 2 and 1, the row centers land at
		/// 1 and 2.5. Each field is then clipped again.
		/// </summary>
		private void UpdateFieldPositions()
		{
			BaseGridElement baseGridElement = base.Parent as BaseGridElement;
			if (baseGridElement != null)
			{
				BBox2 currentGridBBox = this.GetGridBBox(baseGridElement);
				for (int i = 0; i < baseGridElement.Rows.Count; i++)
				{
					if (baseGridElement.Rows[i] != null)
					{
						// x runs left to right within the row and restarts at the box's left edge
						// for every row.
						double x = currentGridBBox.min.x;
						baseGridElement[i].Height = baseGridElement.Rows[i].Props.RealHeight;
						// The box's min.y serves as a cursor: it advances by half a row to reach
						// the row center, then by the other half to reach the next row's bottom.
						currentGridBBox.min.y += baseGridElement[i].Height / 2.0;
						Vector3 fieldCenter = new Vector3(currentGridBBox.min.x, currentGridBBox.min.y, 0.02);
						currentGridBBox.min.y += baseGridElement[i].Height / 2.0;
						for (int j = 0; j < baseGridElement.Columns.Count; j++)
						{
							if (baseGridElement.Columns[j] != null)
							{
								GridField gridField = baseGridElement[i].GridFields[j] as GridField;
								gridField.SetIndices(i, j);
								double fieldWidth = gridField.Width;
								gridField.Center.x = x + gridField.Width / 2.0;
								gridField.Center.y = fieldCenter.y;
								x += fieldWidth;
								gridField.Height = baseGridElement[i].Height;
								// Local contours are rebuilt for every field here, whereas ewm
								// builds them once.
								this.UpdateFieldSurfaces(gridField, this.GetLocalContours(baseGridElement));
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Copies each outline of the element into grid-local coordinates by applying the inverse
		/// element transformation to new Poly3 copies, so element.Contours itself is not moved.
		/// Contour 0 of each entry is the outline, and UpdateFieldSurfaces treats later contours as
		/// openings; with ignoreOpenings only contour 0 is kept.
		/// </summary>
		private Poly3ExList GetLocalContours(BaseGridElement element)
		{
			Poly3ExList poly3ExList = new Poly3ExList();
			foreach (Poly3Ex item in element.Contours)
			{
				Poly3Ex poly3Ex = new Poly3Ex();
				for (int i = 0; i < item.Contours.Count; i++)
				{
					Poly3 poly = item.Contours[i];
					poly3Ex.AddContour(new Poly3(poly));
					if (this.ignoreOpenings)
					{
						break;
					}
				}
				poly3Ex.Transform(element.Transformation.InverseMatrix);
				poly3ExList.Add(poly3Ex);
			}
			return poly3ExList;
		}

		/// <summary>
		/// Rebuilds field.Surfaces in three stages: the field rectangle, inset by row and column
		/// borders, is intersected with the outer outlines; negligible pieces are dropped; then
		/// openings are subtracted. The field ends in StateOpeningConflict when nothing usable
		/// remains. Fields in StateReleveated return before anything is cleared, so their surfaces
		/// stay as they were.
		/// </summary>
		private void UpdateFieldSurfaces(GridField field, Poly3ExList transformedExContours)
		{
			// A previous conflict is cleared so that it is judged again from the current geometry.
			if (field.State == FieldState.StateOpeningConflict)
			{
				field.State = FieldState.StateDefined;
			}
			if (field.State == FieldState.StateReleveated)
			{
				return;
			}
			// list holds a 2D copy of every contour, openings included, indexed like
			// transformedExContours, so openings can be looked up by outline and contour index
			// further down.
			Poly2List poly2List = new Poly2List();
			Poly2ExList list = new Poly2ExList();
			foreach (Poly3Ex item in transformedExContours)
			{
				Poly2Ex poly2Ex = new Poly2Ex();
				foreach (Poly3 contour in item.Contours)
				{
					poly2Ex.AddContour(new Poly2(contour, AxisType.XYPlane));
				}
				list.Add(poly2Ex);
			}
			BaseGridElement baseGridElement = base.Parent as BaseGridElement;
			// Rows are indexed by IndexX and columns by IndexY. When that column does not exist
			// yet, as for new fields in BuildCrossGrid before UpdateColumns runs, the grid's own
			// horizontal gaps are used instead.
			double[] borders = baseGridElement.Rows[field.IndexX].Props.Borders;
			double[] borders2 = (baseGridElement.Columns.Count > field.IndexY) ? baseGridElement.Columns[field.IndexY].Props.Borders : this.elementDistanceX;
			// Example: center x 1.5, width 1 and column borders {0, 0.02} give left 1.0 and right
			// 1.98; the row borders trim bottom and top the same way.
			double left = field.Center.x - field.Width / 2.0 + borders2[0];
			double right = field.Center.x + field.Width / 2.0 - borders2[1];
			double bottom = field.Center.y - field.Height / 2.0 + borders[0];
			double top = field.Center.y + field.Height / 2.0 - borders[1];
			Poly2 fieldPoly = new Poly2();
			fieldPoly.Points.Add(new Vector2(left, bottom));
			fieldPoly.Points.Add(new Vector2(left, top));
			fieldPoly.Points.Add(new Vector2(right, top));
			fieldPoly.Points.Add(new Vector2(right, bottom));
			fieldPoly.Closed = true;
			poly2List.Add(fieldPoly);
			if (poly2List[0].PointCount > 2)
			{
				field.Surfaces.Clear();
				// Only contour 0 of each outline is used for this first cut, so openings play no
				// part until the subtraction step.
				Poly2List poly2List2 = new Poly2List();
				foreach (Poly3Ex current in transformedExContours)
				{
					poly2List2.Add(new Poly2(current[0], AxisType.XYPlane));
				}
				Poly2List poly2List3 = null;
				foreach (Poly2 current2 in poly2List)
				{
					// An And clip keeps the part of the field rectangle that lies inside the
					// outlines; results from several outlines are pooled.
					Poly2List poly2List4 = Poly2Clipper.Clip(Poly2Clipper.OperationType.And, new Poly2Ex(current2), poly2List2);
					if (poly2List4 != null && poly2List4.Count > 0)
					{
						if (poly2List3 == null)
						{
							poly2List3 = new Poly2List();
						}
						poly2List3.AddRange(poly2List4);
					}
				}
				// The rectangle misses every outline, so the field keeps no surface and is marked
				// as conflicting.
				if (poly2List3 == null)
				{
					poly2List.Clear();
					field.State = FieldState.StateOpeningConflict;
				}
				else
				{
					bool containsOther = false;
					for (int i = 1; i < poly2List3.Count; i++)
					{
						Poly2 poly3 = poly2List3[i];
						int j = 0;
						while (j < poly2List3.Count)
						{
							Poly2 poly4 = poly2List3[j];
							if (!poly3.IsAnyPointInside(poly4) && !poly4.IsAnyPointInside(poly3))
							{
								j++;
								continue;
							}
							containsOther = true;
							break;
						}
						if (containsOther)
						{
							continue;
						}
						field.Surfaces.Add(new Poly2Ex(poly3));
					}
					poly2List.Clear();
					poly2List.AddRange(poly2List3);
					double totalArea = 0.0;
					// Pieces under 1E-05 in absolute area are removed; k-- makes the loop examine
					// the element that moved into the removed slot.
					for (int k = 0; k < poly2List.Count; k++)
					{
						Poly2 poly5 = poly2List[k];
						if (System.Math.Abs(poly5.Area) < 1E-05)
						{
							poly2List.RemoveAt(k--);
						}
						else
						{
							totalArea += poly5.Area;
						}
					}
					// A non-negligible total area keeps the pieces and sets their winding to
					// Reverse; otherwise the field is marked as a conflict.
					if (System.Math.Abs(totalArea) > 1E-05)
					{
						foreach (Poly2 current3 in poly2List)
						{
							current3.Winding = WindingRule.Reverse;
						}
					}
					else
					{
						field.State = FieldState.StateOpeningConflict;
					}
				}
				// Openings are subtracted only for a field that is not in conflict and does not
				// ignore openings itself. field.IgnoreOpenings is separate from the grid-wide
				// ignoreOpenings, which already stripped openings from the contours.
				if (field.State != FieldState.StateOpeningConflict && !field.IgnoreOpenings)
				{
					Poly2List poly2List5 = new Poly2List();
					foreach (Poly2 current4 in poly2List)
					{
						poly2List5.Add(new Poly2(current4));
					}
					// The working pieces are replaced by each subtraction result, so later
					// openings cut what earlier ones left. A null result also ends the outer loop.
					for (int l = 0; l < transformedExContours.Count && poly2List5 != null; l++)
					{
						for (int m = 1; m < transformedExContours[l].Contours.Count; m++)
						{
							Poly2Ex poly2Ex2 = new Poly2Ex();
							foreach (Poly2 current5 in poly2List5)
							{
								poly2Ex2.AddContour(current5);
							}
							if (m > 0)
							{
								Poly2 opening = list[l].Contours[m];
								bool affected = false;
								foreach (Poly2 current6 in poly2List5)
								{
									// An opening is subtracted only when one of the
									// IsAnyPointInside, IsInside or IsIntersecting tests against a
									// current piece, or the crossing test against the first
									// clipped piece, succeeds. Openings that fail every test are
									// skipped without a clip.
									if (!opening.IsAnyPointInside(current6, true, true) && !opening.IsInside(current6) && !opening.IsIntersecting(current6) && !poly2List[0].IsIntersecting(opening))
									{
										continue;
									}
									affected = true;
									break;
								}
								if (!affected)
								{
									continue;
								}
								// A copy of the opening with Reverse winding goes into a Not clip,
								// which removes it from all current pieces at once.
								Poly2 reversedOpening = new Poly2(opening);
								reversedOpening.Winding = WindingRule.Reverse;
								poly2List5 = Poly2Clipper.Clip(Poly2Clipper.OperationType.Not, poly2Ex2, new Poly2List
								{
									reversedOpening
								});
							}
							if (poly2List5 == null)
							{
								field.State = FieldState.StateOpeningConflict;
								break;
							}
							// A subtraction that removes everything, or leaves only an empty
							// bounding box, marks the field as a conflict and stops checking this
							// outline's remaining openings.
							if (poly2List5.Count == 0 || poly2List5.GetBBox().IsEmpty)
							{
								field.State = FieldState.StateOpeningConflict;
								break;
							}
						}
					}
					// Invalid pieces are dropped; the rest take the winding of the first clipped
					// piece, which was set to Reverse above.
					foreach (Poly2 current7 in poly2List5 ?? new Poly2List())
					{
						Poly2 surface = new Poly2(current7);
						if (surface.IsValid)
						{
							surface.Winding = poly2List[0].Winding;
							field.Surfaces.Add(new Poly2Ex(surface));
						}
					}
				}
				// If Surfaces is still empty at this point, the clipped pieces without opening
				// cuts become the surfaces.
				if (field.Surfaces.Count == 0)
				{
					foreach (Poly2 current8 in poly2List)
					{
						field.Surfaces.Add(new Poly2Ex(current8));
					}
				}
				// Whatever was added, a total surface area below 1E-05 marks the field as a
				// conflict.
				if (System.Math.Abs(field.Surfaces.Area) < 1E-05)
				{
					field.State = FieldState.StateOpeningConflict;
				}
			}
		}

		/// <summary>
		/// Rebuilds the column elements from the row fields. Row 0 decides how many columns exist.
		/// Existing columns have their field lists cleared, and every column then receives the j-th
		/// field of each row in row order, so columns list their fields bottom to top. Needs at
		/// least one row and no row with more fields than row 0. With updateColumnHeight, each
		/// column's Height becomes the sum of its field heights.
		/// </summary>
		private void UpdateColumns(BaseGridElement parentElement, bool updateColumnHeight)
		{
			// Counted from scratch on every call: one per field in StateDefined across all rows.
			this.activeFieldsCount = 0;
			BasePropertiesCollList columnPropsList = this.CreateColumnPropsList();
			for (int i = 0; i < parentElement.Rows.Count; i++)
			{
				GridRowBase fields = parentElement.Rows[i].Fields;
				for (int j = 0; j < fields.GridFields.Count; j++)
				{
					// Column elements are created or resized only while walking row 0; later rows
					// just append their fields.
					if (i == 0)
					{
						if (parentElement.Columns.Count <= j)
						{
							// A missing column is created at the gross element width and then
							// given the field's actual width. AddColumnElement has already
							// appended it, so Columns[j] below refers to it.
							BaseGridColumnElement baseGridColumnElement = this.AddColumnElement(columnPropsList, parentElement, j, this.ElementWidthTotal);
							baseGridColumnElement.Props.RealWidth = fields.GridFields[j].Width;
							parentElement.Columns[j].Props.Borders[1] = this.elementDistanceX[1];
							baseGridColumnElement.Transformation.CopyValuesFrom(parentElement.Transformation);
						}
						else
						{
							parentElement.Columns[j].Props.RealWidth = fields.GridFields[j].Width;
							parentElement.Columns[j].Props.Width = fields.GridFields[j].Width;
							if (updateColumnHeight)
							{
								parentElement.Columns[j].Props.Borders[1] = this.elementDistanceX[1];
								// Height is zeroed here, and the per-row additions below sum the
								// field heights, e.g. rows of 2.02 and 0.96 give 2.98.
								parentElement.Columns[j].Props.Height = 0.0;
								this.UpdateColumnElement(parentElement.Columns[j]);
							}
							// Clearing before the appends below keeps fields from being listed
							// twice when this runs again.
							parentElement.Columns[j].Column.GridFields.Clear();
						}
					}
					if (updateColumnHeight)
					{
						parentElement.Columns[j].Props.Height += fields.GridFields[j].Height;
					}
					parentElement.Columns[j].Column.GridFields.Add(fields.GridFields[j]);
					if (fields.GridFields[j].State == FieldState.StateDefined)
					{
						this.activeFieldsCount++;
					}
				}
			}
			// Surplus columns are removed from the end: each is deleted, its visualization
			// disposed, taken out of the document and off the grid's children, then dropped from
			// the list. A null slot is only dropped.
			if (parentElement.Columns.Count > parentElement.Rows[0].Fields.GridFields.Count)
			{
				while (parentElement.Columns.Count > parentElement.Rows[0].Fields.GridFields.Count)
				{
					int index = parentElement.Columns.Count - 1;
					if (parentElement.Columns[index] != null)
					{
						parentElement.Columns[index].Delete(false);
						parentElement.Columns[index].DisposeVisualizationObject(true);
						parentElement.Document.Remove(parentElement.Columns[index], UndoMode.None);
						parentElement.RemoveChildElement(parentElement.Columns[index], false);
					}
					parentElement.Columns.RemoveAt(parentElement.Columns.Count - 1);
				}
			}
			// The first and last columns get their position markers; with a single column the Last
			// assignment overwrites First.
			if (parentElement.Columns.Count > 0)
			{
				parentElement.Columns[0].Position = GridPosition.First;
				parentElement.Columns[parentElement.Columns.Count - 1].Position = GridPosition.Last;
			}
		}

		/// <summary>
		/// Measures the grid area in local coordinates. The outer contour of each outline is
		/// copied, moved by the inverse element transformation and measured, and the box is then
		/// shrunk by the border values of this object's contours[0]. Example: local x from 0 to 5
		/// with left and right borders of 0.1 gives 0.1 to 4.9, a width of 4.8.
		/// </summary>
		private BBox2 GetGridBBox(BaseGridElement element)
		{
			Poly3List poly3List = new Poly3List();
			foreach (Poly3Ex current in element.Contours)
			{
				poly3List.Add(new Poly3(current[0]));
			}
			poly3List.Transform(element.Transformation.InverseMatrix);
			// Starting from MaxValue and MinValue lets the first contour set each extreme; with no
			// outlines, those starting values are what the border shrink is applied to.
			double minY = double.MaxValue;
			double minX = double.MaxValue;
			double maxY = double.MinValue;
			double maxX = double.MinValue;
			foreach (Poly3 current2 in poly3List)
			{
				double y = current2.GetPointMin(AxisType.YZPlane).y;
				if (minY > y)
				{
					minY = y;
				}
				double x = current2.GetPointMin(AxisType.XZPlane).x;
				if (minX > x)
				{
					minX = x;
				}
				double y2 = current2.GetPointMax(AxisType.YZPlane).y;
				if (maxY < y2)
				{
					maxY = y2;
				}
				double x2 = current2.GetPointMax(AxisType.XZPlane).x;
				if (maxX < x2)
				{
					maxX = x2;
				}
			}
			minX += this.contours[0].LeftBorder;
			maxX -= this.contours[0].RightBorder;
			minY += this.contours[0].LowerBorder;
			maxY -= this.contours[0].UpperBorder;
			return new BBox2(minX, minY, maxX, maxY);
		}

		/// <summary>
		/// Looks up the shared properties list for row elements with sub type 0 and makes sure it
		/// holds a BaseGridRowElementProperties. A default one is added the first time, so later
		/// calls find it there.
		/// </summary>
		protected virtual BasePropertiesCollList CreateRowPropsList()
		{
			BasePropertiesCollList basePropertiesCollList = Application.BaseProps.FindBasePropertiesList(typeof(BaseGridRowElement), 0);
			BaseGridRowElementProperties baseGridRowElementProperties = basePropertiesCollList.GetTypedObject(typeof(BaseGridRowElementProperties)) as BaseGridRowElementProperties;
			if (baseGridRowElementProperties == null)
			{
				baseGridRowElementProperties = new BaseGridRowElementProperties();
				basePropertiesCollList.Add(baseGridRowElementProperties);
			}
			return basePropertiesCollList;
		}

		/// <summary>
		/// Every new field starts in StateDefined and receives this object's two distance arrays
		/// themselves.
		/// </summary>
		protected virtual GridField AddField(double width, double height, Vector3 fieldCenter, int indexX, int indexY)
		{
			GridField gridField = new GridField(width, height, fieldCenter, this.elementDistanceX, this.elementDistanceY, indexX, indexY);
			gridField.State = FieldState.StateDefined;
			return gridField;
		}

		/// <summary>
		/// Same lookup-or-create pattern as CreateRowPropsList, applied to column elements.
		/// </summary>
		protected virtual BasePropertiesCollList CreateColumnPropsList()
		{
			BasePropertiesCollList basePropertiesCollList = Application.BaseProps.FindBasePropertiesList(typeof(BaseGridColumnElement), 0);
			BaseGridColumnElementProperties baseGridColumnElementProperties = basePropertiesCollList.GetTypedObject(typeof(BaseGridColumnElementProperties)) as BaseGridColumnElementProperties;
			if (baseGridColumnElementProperties == null)
			{
				baseGridColumnElementProperties = new BaseGridColumnElementProperties();
				basePropertiesCollList.Add(baseGridColumnElementProperties);
			}
			return basePropertiesCollList;
		}

		/// <summary>
		/// Creates the column, gives it the material at index 2 when there are more than two
		/// materials, and appends it to grid.Columns. Only when the grid has a Foil is it
		/// registered as a child and inserted into the document on that foil.
		/// </summary>
		protected virtual BaseGridColumnElement AddColumnElement(BasePropertiesCollList columnPropsList, BaseGridElement grid, int index, double width)
		{
			BaseGridColumnElement baseGridColumnElement = this.CreateColumnElement(columnPropsList, index, width, grid);
			if (base.Materials.Count > 2)
			{
				baseGridColumnElement.AddMaterial(base.Materials[2], 1, true);
			}
			baseGridColumnElement.Props.RealWidth = width;
			grid.Columns.Add(baseGridColumnElement);
			if (grid.Foil != null)
			{
				grid.AddChildElement(baseGridColumnElement, false);
				baseGridColumnElement.Document.Insert(baseGridColumnElement, grid.Foil, UndoMode.None);
			}
			return baseGridColumnElement;
		}

		/// <summary>
		/// Wraps a vertical GridColumnBase for the given index and width in a column element that
		/// uses the grid's document.
		/// </summary>
		protected virtual BaseGridColumnElement CreateColumnElement(BasePropertiesCollList columnPropsList, int index, double width, BaseGridElement grid)
		{
			GridColumnBase grid2 = new GridColumnBase(GridOrientation.Vertical, grid, index, width);
			return new BaseGridColumnElement(grid.Document, columnPropsList, GridOrientation.Vertical, grid2);
		}

		/// <summary>
		/// Row counterpart of AddColumnElement, except that material index 1 is used without a
		/// count check, so base.Materials must hold at least two entries. Here the document insert
		/// comes before the child registration.
		/// </summary>
		private BaseGridRowElement AddRowElement(BasePropertiesCollList rowPropsList, BaseGridElement gridElement, int index, double height, bool createFields = false)
		{
			BaseGridRowElement baseGridRowElement = this.CreateRowElement(rowPropsList, index, height, gridElement);
			baseGridRowElement.AddMaterial(base.Materials[1], 1, true);
			baseGridRowElement.Props.RealHeight = height;
			gridElement.Rows.Add(baseGridRowElement);
			if (gridElement.Foil != null)
			{
				baseGridRowElement.Document.Insert(baseGridRowElement, gridElement.Foil, UndoMode.None);
				gridElement.AddChildElement(baseGridRowElement, false);
			}
			return baseGridRowElement;
		}

		protected virtual BaseGridRowElement CreateRowElement(BasePropertiesCollList rowPropsList, int index, double height, BaseGridElement grid)
		{
			GridRowBase grid2 = new GridRowBase(GridOrientation.None, grid, index, height);
			return new BaseGridRowElement(grid.Document, rowPropsList, GridOrientation.Horizontal, grid2);
		}

		/// <summary>
		/// Returns false without changing anything when there is no config category. Otherwise
		/// every grid value is loaded with its fallback, the line and fill settings read their own
		/// defaults, and the base result is returned. The fallbacks differ from the field
		/// initializers for cellColor (Blue) and elementHeight (1).
		/// </summary>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
			{
				return false;
			}
			this.elementDistanceX = configCategory.GetValue<double[]>("elementDistanceX", new double[]
			{
			0d,
			0.02d
			});
			this.elementDistanceY = configCategory.GetValue<double[]>("elementDistanceY", new double[]
			{
			0d,
			0.02d
			});
			this.cellColor = configCategory.GetValue<Color>("cellColor", Color.Blue);
			this.elementLineProps.ReadDefaults(eventArgs);
			((FillProperties)this.elementFillProps).ReadDefaults(eventArgs);
			this.elementHeight = configCategory.GetValue<double>("elementHeight", 1d);
			this.elementWidth = configCategory.GetValue<double>("elementWidth", 1d);
			this.elementDepth = configCategory.GetValue<double>("elementDepth", 0.1d);
			this.averageGridX = configCategory.GetValue<bool>("averageGridX", false);
			this.averageGridY = configCategory.GetValue<bool>("averageGridY", false);
			this.alignmentX = configCategory.GetValue<GridAlignment>("alignmentX", GridAlignment.Center);
			this.alignmentY = configCategory.GetValue<GridAlignment>("alignmentY", GridAlignment.Left);
			this.elementAlignmentX = configCategory.GetValue<GridAlignment>("elementAlignmentX", GridAlignment.Left);
			this.elementAlignmentY = configCategory.GetValue<GridAlignment>("elementAlignmentY", GridAlignment.Top);
			this.profileFileH = configCategory.GetValue<string>("profileFileH", string.Empty);
			this.profileFileV = configCategory.GetValue<string>("profileFileV", string.Empty);
			// The key is the singular useHorizontalProfile, matching WriteDefaults, so both must
			// change together.
			this.useHorizontalProfiles = configCategory.GetValue<bool>("useHorizontalProfile", true);
			this.useVerticalProfiles = configCategory.GetValue<bool>("useVerticalProfiles", true);
			this.texture = configCategory.GetValue<string>("texture", string.Empty);
			this.ignoreOpenings = configCategory.GetValue<bool>("ignoreOpenings", false);
			return base.ReadDefaults(eventArgs);
		}

		/// <summary>
		/// Base defaults are written first, even when the category is null. The result is false in
		/// that case and true otherwise, whatever the base returned. activeFieldsCount and
		/// parentDepth are not stored.
		/// </summary>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			base.WriteDefaults(eventArgs);
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
			{
				return false;
			}
			configCategory.SetValue("elementDistanceX", this.elementDistanceX);
			configCategory.SetValue("elementDistanceY", this.elementDistanceY);
			configCategory.SetValue("cellColor", this.cellColor);
			this.elementLineProps.WriteDefaults(eventArgs);
			((FillProperties)this.elementFillProps).WriteDefaults(eventArgs);
			configCategory.SetValue("elementHeight", this.elementHeight);
			configCategory.SetValue("elementWidth", this.elementWidth);
			configCategory.SetValue("elementDepth", this.elementDepth);
			configCategory.SetValue("averageGridX", this.averageGridX);
			configCategory.SetValue("averageGridY", this.averageGridY);
			configCategory.SetValue("alignmentX", this.alignmentX);
			configCategory.SetValue("alignmentY", this.alignmentY);
			configCategory.SetValue("elementAlignmentX", this.elementAlignmentX);
			configCategory.SetValue("elementAlignmentY", this.elementAlignmentY);
			configCategory.SetValue("profileFileH", this.profileFileH);
			configCategory.SetValue("profileFileV", this.profileFileV);
			configCategory.SetValue("useHorizontalProfile", this.useHorizontalProfiles);
			configCategory.SetValue("useVerticalProfiles", this.useVerticalProfiles);
			configCategory.SetValue("texture", this.texture);
			configCategory.SetValue("ignoreOpenings", this.ignoreOpenings);
			return true;
		}

		/// <summary>
		/// Same refresh as ewm without UpdateOpenings. The grid leaves the view manager, its solid
		/// geometry is rebuilt, all fields are clipped again against one set of local contours, and
		/// the visualization is recreated before the grid is reinserted.
		/// </summary>
		public void UpdateFieldPolys()
		{
			BaseGridElement baseGridElement = base.Parent as BaseGridElement;
			if (baseGridElement == null)
			{
				return;
			}
			baseGridElement.Document.ViewManRemove(baseGridElement, false);
			baseGridElement.ConstructSolidGeometry();
			Poly3ExList poly3ExList = this.GetLocalContours(baseGridElement);
			foreach (BaseGridRowElement current in baseGridElement.Rows)
			{
				foreach (GridField current2 in current.Fields.GridFields)
				{
					this.UpdateFieldSurfaces(current2, poly3ExList);
				}
			}
			baseGridElement.CreateVisualizationObject();
			baseGridElement.Document.ViewManInsert(baseGridElement, false);
		}

		/// <summary>
		/// Passes the pending rebuildElements flag, set by SetUpdateState, as resetElements. A
		/// plain BuildCrossGrid() call binds to this overload rather than to the one with the
		/// optional parameter, so it does not default to resetting.
		/// </summary>
		public virtual void BuildCrossGrid()
		{
			this.BuildCrossGrid(this.rebuildElements);
		}

		/// <summary>
		/// Lays the grid out over the current outline. Counts and sizes come from the grid box and
		/// element size; surplus rows and columns are removed; each row is reused or created and
		/// filled with fields left to right; every field is clipped. Then the columns are rebuilt
		/// from the rows, border lines are set and row and column geometry is built. With
		/// resetElements false, existing fields keep their state and are only moved and resized.
		/// </summary>
		public virtual void BuildCrossGrid(bool resetElements = true)
		{
			BaseGridElement baseGridElement = base.Parent as BaseGridElement;
			if (baseGridElement != null)
			{
				baseGridElement.ConstructSolidGeometry();
				double columnWidth;
				double rowHeight;
				double firstColumnWidth;
				double firstRowHeight;
				double lastColumnWidth;
				double lastRowHeight;
				double horizontalSpacing = this.elementDistanceX[0] + this.elementDistanceX[1];
				double verticalSpacing = this.elementDistanceY[0] + this.elementDistanceY[1];
				int rowCount;
				int columnCount;
				BBox2 gridBounds = this.GetGridBBox(baseGridElement);
				// Average mode rounds the count up and spreads the width evenly, e.g. width 5 with
				// gross pitch 1.02 gives ceil(4.90) = 5 columns of 1.0.
				if (this.averageGridX)
				{
					columnCount = (int)System.Math.Ceiling(gridBounds.Width / (this.elementWidth + horizontalSpacing));
					columnWidth = gridBounds.Width / columnCount;
					firstColumnWidth = columnWidth;
					lastColumnWidth = columnWidth;
				}
				else
				{
					columnWidth = this.elementWidth + horizontalSpacing;
					double halfWidth = gridBounds.Width / 2.0;
					// Center alignment has three cases. A box no wider than one pitch gets a
					// single column of the full width. One no wider than two pitches gets a full
					// column between two equal edge columns. Otherwise an even count of full
					// columns sits between two equal edge columns.
					if (this.alignmentX == GridAlignment.Center)
					{
						if (columnWidth >= gridBounds.Width + 1E-05)
						{
							columnCount = 1;
							firstColumnWidth = gridBounds.Width;
							lastColumnWidth = 0.0;
						}
						else if (2.0 * columnWidth >= gridBounds.Width + 1E-05)
						{
							// Example: width 1.5 with pitch 1.02 gives three columns, the two
							// edges (1.5 - 1.02) / 2 = 0.24 wide.
							columnCount = 3;
							firstColumnWidth = (gridBounds.Width - columnWidth) / 2.0;
							lastColumnWidth = firstColumnWidth;
						}
						else
						{
							// Example: width 5 and pitch 1.02 give floor(2.5 / 1.02) * 2 = 4 full
							// columns. Each edge gets (5 - 4.08) / 2 + 0.01 = 0.47, and the count
							// becomes 6.
							columnCount = (int)System.Math.Floor(halfWidth / columnWidth) * 2;
							firstColumnWidth = (columnCount == 0) ? gridBounds.Width : ((gridBounds.Width - columnCount * columnWidth) / 2.0);
							firstColumnWidth += horizontalSpacing / 2.0;
							lastColumnWidth = firstColumnWidth;
							columnCount += (columnCount == 0) ? 1 : 2;
						}
					}
					else
					{
						// The other alignments start from the number of full columns, and
						// remainingWidth is what is left after them, e.g. floor(5 / 1.02) = 4 full
						// columns leave 0.92.
						columnCount = (int)System.Math.Floor(gridBounds.Width / columnWidth);
						double remainingWidth = gridBounds.Width - (this.ElementWidth + horizontalSpacing) * columnCount;
						if (this.alignmentX == GridAlignment.Left)
						{
							// Left: full columns start at the left and the leftover becomes the
							// last column (0.92 in the example). An exact fit keeps the last
							// column at full width, and a leftover narrower than the right gap
							// drops one column.
							firstColumnWidth = columnWidth;
							lastColumnWidth = (gridBounds.Width - columnCount * columnWidth > 1E-05) ? (gridBounds.Width - columnCount * columnWidth) : columnWidth;
							if (lastColumnWidth < this.elementDistanceX[1])
							{
								columnCount--;
							}
						}
						else if (this.alignmentX == GridAlignment.Right)
						{
							// Right: the leftover becomes the first column and the last column is
							// full.
							lastColumnWidth = columnWidth;
							firstColumnWidth = gridBounds.Width - columnCount * columnWidth;
						}
						else
						{
							// Any other value splits the leftover into two equal edge columns, (5
							// - 4.08) / 2 = 0.46 each. One column is added here and one more below
							// when the leftover is wide enough, giving 6 in the example.
							firstColumnWidth = (gridBounds.Width - columnCount * columnWidth) / 2.0;
							lastColumnWidth = firstColumnWidth;
							columnCount++;
						}
						// A leftover wider than the gaps plus 0.005 counts as a partial column, so
						// the example's 0.92 raises 4 to 5 for Left and Right.
						if (remainingWidth > horizontalSpacing + 0.005)
						{
							columnCount++;
						}
					}
				}
				if (this.averageGridY)
				{
					// Average mode for rows mirrors the column case: the count is rounded up and
					// the height spread evenly.
					rowCount = (int)System.Math.Ceiling(gridBounds.Height / (this.ElementHeight + verticalSpacing));
					rowHeight = gridBounds.Height / rowCount;
					lastRowHeight = rowHeight;
					firstRowHeight = rowHeight;
				}
				else
				{
					rowHeight = this.elementHeight + verticalSpacing;
					// Counts the full rows that fit; on an exact multiple one is taken back so the
					// partial row does not come out as zero. Example: pitch 2.0 and height 6 give
					// 3, reduced to 2; with Bottom the last row gets 6 - 4 = 2, and the final
					// increment makes 3 rows.
					rowCount = (int)System.Math.Floor(gridBounds.Height / rowHeight);
					if (System.Math.Abs(rowCount - gridBounds.Height / (this.ElementHeight + verticalSpacing)) < 1E-08)
					{
						rowCount--;
					}
					if (this.alignmentY == GridAlignment.Bottom)
					{
						firstRowHeight = rowHeight;
						lastRowHeight = gridBounds.Height - rowCount * rowHeight;
					}
					else if (this.alignmentY == GridAlignment.Top)
					{
						lastRowHeight = rowHeight;
						firstRowHeight = gridBounds.Height - rowCount * rowHeight;
					}
					else
					{
						firstRowHeight = (gridBounds.Height - rowCount * rowHeight) / 2.0;
						lastRowHeight = firstRowHeight;
						rowCount++;
					}
					// Counts the partial row; the middle branch above has already counted its
					// second edge row. Example: pitch 2.02 and height 5 with Center give edges of
					// 0.48 and 4 rows.
					rowCount++;
				}

				Poly3ExList poly3ExList = this.GetLocalContours(baseGridElement);
				// Rows stack upward from the box's bottom, so row 0 is the lowest.
				double rowBottom = gridBounds.min.y;
				BasePropertiesCollList basePropertiesCollList = CreateRowPropsList();
				// Surplus rows and columns are removed from the document and from the lists before
				// the remaining ones are reused.
				if (baseGridElement.Rows.Count > rowCount)
				{
					for (int i = rowCount; i < baseGridElement.Rows.Count; i++)
					{
						baseGridElement.Document.Remove(baseGridElement.Rows[i], UndoMode.None, true);
					}
					baseGridElement.Rows.RemoveRange(rowCount, baseGridElement.Rows.Count - rowCount);
				}
				if (baseGridElement.Columns.Count > columnCount)
				{
					for (int j = columnCount; j < baseGridElement.Columns.Count; j++)
					{
						baseGridElement.Document.Remove(baseGridElement.Columns[j], UndoMode.None, true);
					}
					baseGridElement.Columns.RemoveRange(columnCount, baseGridElement.Columns.Count - columnCount);
				}
				for (int k = 0; k < rowCount; k++)
				{
					// The first and last rows get the edge heights and all others the full pitch;
					// with a single row the first height wins.
					double currentRowHeight = (k == 0) ? firstRowHeight : ((k == rowCount - 1) ? lastRowHeight : rowHeight);
					BaseGridRowElement baseGridRowElement;
					if (baseGridElement.Rows.Count <= k)
					{
						baseGridRowElement = this.AddRowElement(basePropertiesCollList, baseGridElement, k, currentRowHeight, false);
					}
					else
					{
						baseGridRowElement = baseGridElement.Rows[k];
						if (resetElements)
						{
							baseGridRowElement.Fields.GridFields.Clear();
							// A reset clears the row's fields so that all of them are created anew
							// below, and sets the row's material id to 0.
							baseGridRowElement.Props.MaterialId = 0;
						}
						this.UpdateRowElement(baseGridRowElement);
					}
					baseGridRowElement.Transformation.CopyValuesFrom(baseGridElement.Transformation);
					baseGridRowElement.Props.RealHeight = currentRowHeight;
					// RealHeight is the actual, possibly partial height, while Height is the
					// nominal gross height. A partial row therefore has Height above RealHeight,
					// which ReDimCrossGrid uses as spare room.
					baseGridRowElement.Props.Height = this.ElementHeightTotal;
					baseGridRowElement.Props.Width = gridBounds.Width;
					// The top row gets no top gap.
					baseGridRowElement.Props.Borders[1] = ((k == rowCount - 1) ? 0.0 : this.elementDistanceY[1]);
					double fieldLeft = gridBounds.min.x;
					// gridBounds.min.y is overwritten with the row center and used as the field
					// center y, while rowBottom keeps the running bottom edge.
					gridBounds.min.y = rowBottom + baseGridRowElement.Props.RealHeight / 2.0;
					rowBottom += baseGridRowElement.Props.RealHeight;
					Vector3 fieldCenter = new Vector3(gridBounds.min.x, gridBounds.min.y, 0.02);
					for (int l = 0; l < columnCount; l++)
					{
						if (baseGridRowElement.Fields.GridFields.Count > columnCount)
						{
							baseGridRowElement.Fields.GridFields.RemoveRange(columnCount, baseGridRowElement.Fields.GridFields.Count - columnCount);
						}
						// The last column takes lastColumnWidth only when it exceeds the gaps plus
						// 0.005 and otherwise falls back to the full pitch; a single column always
						// takes firstColumnWidth.
						double currentColumnWidth = (l == 0) ? firstColumnWidth : ((l == columnCount - 1 && lastColumnWidth > horizontalSpacing + 0.005) ? lastColumnWidth : columnWidth);
						fieldCenter.x = fieldLeft + currentColumnWidth / 2.0;
						fieldLeft += currentColumnWidth;
						bool isNew = false;
						GridField gridField;
						// Without a reset, existing fields are moved and resized in place and keep
						// their state. This path reads Columns[l], so it relies on the column
						// elements left by the previous build.
						if (!resetElements && l < baseGridRowElement.Fields.GridFields.Count)
						{
							gridField = (baseGridRowElement.Fields.GridFields[l] as GridField);
							gridField.Center.CopyValuesFrom(fieldCenter);
							gridField.UpdateFieldPoly(currentColumnWidth, baseGridRowElement.Props.RealHeight, baseGridRowElement.Props.Borders, baseGridElement.Columns[l].Props.Borders);
							gridField.SetIndices(k, l);
						}
						else
						{
							isNew = true;
							// New fields record the gross element size and, when their column
							// already exists, set that column's borders to the grid's horizontal
							// gap array.
							gridField = this.AddField(currentColumnWidth, baseGridRowElement.Props.RealHeight, fieldCenter, k, l);
							gridField.GrossWidth = this.ElementWidthTotal;
							gridField.GrossHeight = this.ElementHeightTotal;
							if (baseGridElement.Columns.Count > l)
							{
								baseGridElement.Columns[l].Props.Borders = this.elementDistanceX;
							}
						}
						// The field is clipped before it is added, so a new field enters the row
						// with its surfaces and state already set.
						this.UpdateFieldSurfaces(gridField, poly3ExList);
						if (isNew)
						{
							baseGridRowElement.Fields.GridFields.Add(gridField);
							gridField.MaterialId = 0;
						}
					}
				}
				// Marks the bottom and top rows, using baseGridElement.Count for the last index.
				if (baseGridElement.Count > 0)
				{
					baseGridElement.Rows[0].Position = GridPosition.First;
					baseGridElement.Rows[baseGridElement.Count - 1].Position = GridPosition.Last;
				}
			}
			if (baseGridElement == null)
			{
				return;
			}
			// BuildBorderLines reads the first and last field of each column, so it has to run
			// after UpdateColumns has refilled the column lists.
			this.UpdateColumns(baseGridElement, true);
			foreach (BaseGridColumnElement current in baseGridElement.Columns)
			{
				if (baseGridElement.Foil != null)
				{
					baseGridElement.AddChildElement(current, false);
				}
			}
			this.BuildBorderLines(baseGridElement);
			foreach (BaseGridRowElement current2 in baseGridElement.Rows)
			{
				current2.ConstructSolidGeometry();
			}
			foreach (BaseGridColumnElement current3 in baseGridElement.Columns)
			{
				current3.ConstructSolidGeometry();
			}
			// The pending rebuild flag is cleared only when a grid parent exists; the early return
			// above skips it otherwise.
			this.rebuildElements = false;
			baseGridElement.CreateAnchorPoints();
		}

		protected virtual void UpdateRowElement(BaseGridRowElement row)
		{
		}

		protected virtual void UpdateColumnElement(BaseGridColumnElement column)
		{
		}

		/// <summary>
		/// Each row gets two lines along the bottom and top edges of its fields, from the left edge
		/// of the first field to the right edge of the last. Each column gets its left and right
		/// edges, from the bottom of its first field to the top of its last. Every non-null row and
		/// column needs at least one field, and all z values come from the first field.
		/// </summary>
		public void BuildBorderLines(BaseGridElement grid)
		{
			for (int i = 0; i < grid.Rows.Count; i++)
			{
				if (grid.Rows[i] != null)
				{
					GridRowBase fields = grid.Rows[i].Fields;
					GridField gridField = fields.GridFields[0] as GridField;
					GridField gridField2 = fields.GridFields[fields.GridFields.Count - 1] as GridField;
					fields.BorderLines[0] = new Line3(new Vector3(gridField.Center.x - gridField.Width / 2.0, gridField.Center.y - gridField.Height / 2.0, gridField.Center.z), new Vector3(gridField2.Center.x + gridField2.Width / 2.0, gridField2.Center.y - gridField2.Height / 2.0, gridField.Center.z));
					fields.BorderLines[1] = new Line3(new Vector3(gridField.Center.x - gridField.Width / 2.0, gridField.Center.y + gridField.Height / 2.0, gridField.Center.z), new Vector3(gridField2.Center.x + gridField2.Width / 2.0, gridField2.Center.y + gridField2.Height / 2.0, gridField.Center.z));
				}
			}
			for (int j = 0; j < grid.Columns.Count; j++)
			{
				if (grid.Columns[j] != null)
				{
					GridColumnBase column = grid.Columns[j].Column;
					GridField gridField3 = column.GridFields[0] as GridField;
					GridField gridField4 = column.GridFields[column.GridFields.Count - 1] as GridField;
					column.BorderLines[0] = new Line3(new Vector3(gridField3.Center.x - gridField3.Width / 2.0, gridField3.Center.y - gridField3.Height / 2.0, gridField3.Center.z), new Vector3(gridField4.Center.x - gridField4.Width / 2.0, gridField4.Center.y + gridField4.Height / 2.0, gridField3.Center.z));
					column.BorderLines[1] = new Line3(new Vector3(gridField3.Center.x + gridField3.Width / 2.0, gridField3.Center.y - gridField3.Height / 2.0, gridField3.Center.z), new Vector3(gridField4.Center.x + gridField4.Width / 2.0, gridField4.Center.y + gridField4.Height / 2.0, gridField3.Center.z));
				}
			}
		}

		/// <summary>
		/// Derives the net element height from the new gross height, then walks the rows from the
		/// bottom, giving each the new height until the box height is used up. The row that reaches
		/// the top gets the rest, and rows beyond it are removed. Returns the height left
		/// uncovered. Example: box 5, new height 2, four rows: heights 2, 2 and 1, the fourth row
		/// removed, returns 0; with only two rows it returns 1.
		/// </summary>
		public double ResizeAllRows(double newHeight, BaseGridElement grid)
		{
			BBox2 currentGridBBox = this.GetGridBBox(grid);
			this.elementHeight = newHeight - this.elementDistanceY[0] - this.elementDistanceY[1];
			double remainingHeight = currentGridBBox.Height;
			for (int i = 0; i < grid.Rows.Count; i++)
			{
				if (remainingHeight <= 0.0)
				{
					// i-- keeps the index on the row that slides into the removed slot.
					grid.RemoveAt(i--);
					continue;
				}
				BaseGridRowElement baseGridRowElement = grid.Rows[i];
				double rowHeight;
				if (remainingHeight >= newHeight)
				{
					remainingHeight -= newHeight;
					rowHeight = newHeight;
				}
				else
				{
					rowHeight = remainingHeight;
					remainingHeight = 0.0;
				}
				baseGridRowElement.Props.Height = rowHeight;
				grid[i].Height = baseGridRowElement.Props.Height;
				// A row that leaves height for further rows gets RealHeight equal to the new
				// height; the row that meets the top gets the remaining amount.
				if (remainingHeight > 0.0)
				{
					baseGridRowElement.Props.RealHeight = newHeight;
				}
				else
				{
					baseGridRowElement.Props.RealHeight = rowHeight;
				}
			}
			return remainingHeight;
		}

		/// <summary>
		/// Column counterpart of ResizeAllRows, walking the columns of row 0 from the left across
		/// the box width. Each column gets the new width in every row until the width runs out, the
		/// column that reaches the edge gets the rest, and later columns and fields are removed.
		/// Returns the uncovered width, or 0 when there are no rows. Example: width 5 and new width
		/// 2 give widths 2, 2 and 1 and return 0.
		/// </summary>
		private double ResizeAllColumns(double newWidth, BaseGridElement grid)
		{
			if (grid.Rows.Count == 0)
			{
				return 0.0;
			}
			double remainingWidth = this.GetGridBBox(grid).Width;
			BaseGridRowElement baseGridRowElement = grid.Rows[0];
			for (int i = 0; i < baseGridRowElement.Fields.GridFields.Count; i++)
			{
				foreach (BaseGridRowElement current in grid.Rows)
				{
					current.Fields.GridFields[i].Width = ((remainingWidth >= newWidth) ? newWidth : remainingWidth);
				}
				// Props.Width and Column.Width keep the nominal width even for the partial last
				// column; only RealWidth and the field widths carry the partial value.
				grid.Columns[i].Props.Width = newWidth;
				grid.Columns[i].Column.Width = newWidth;
				if (remainingWidth >= newWidth)
				{
					grid.Columns[i].Props.RealWidth = newWidth;
				}
				else
				{
					grid.Columns[i].Props.RealWidth = remainingWidth;
					remainingWidth = 0.0;
				}
				// Once no width is left, every column and field to the right of this one is
				// removed and the walk stops.
				if (System.Math.Abs(remainingWidth) < 1E-05)
				{
					while (grid.Columns.Count > i + 1)
					{
						int index = grid.Columns.Count - 1;
						if (grid.Columns[index] != null)
						{
							grid.Columns[index].Delete(false);
							grid.Columns[index].DisposeVisualizationObject(true);
							grid.Document.Remove(grid.Columns[index], UndoMode.None);
							grid.RemoveChildElement(grid.Columns[index], false);
						}
						grid.Columns.RemoveAt(grid.Columns.Count - 1);
					}
					foreach (BaseGridRowElement current2 in grid.Rows)
					{
						while (current2.Fields.GridFields.Count > i + 1)
						{
							current2.Fields.GridFields.Remove(current2.Fields.GridFields[current2.Fields.GridFields.Count - 1]);
						}
					}
					break;
				}
				if (remainingWidth >= newWidth)
				{
					remainingWidth -= newWidth;
				}
			}
			// The net element width is derived from the new gross width after the walk, e.g. 2 -
			// 0.02 = 1.98.
			this.elementWidth = newWidth - (elementDistanceX[0] + elementDistanceX[1]);
			return remainingWidth;
		}

		/// <summary>
		/// Adjusts the grid after one row or column element changed size; an index of -1 skips that
		/// direction. In the row part, a positive difference means the row grew and is paid for by
		/// the top rows, while a negative one means it shrank and new rows fill the gap. Below
		/// 1E-05 nothing changes unless ResizeAll is requested.
		/// </summary>
		public void ReDimCrossGrid(int changedRowIndex, int changedColumnIndex, GridResizeOptions resizeOptions, double difference)
		{
			BaseGridElement baseGridElement = base.Parent as BaseGridElement;
			if (baseGridElement != null && (System.Math.Abs(difference) > 1E-05 || resizeOptions == GridResizeOptions.ResizeAll))
			{
				if (changedRowIndex > -1)
				{
					BaseGridRowElement baseGridRowElement = baseGridElement.Rows[changedRowIndex];
					double remaining = difference;
					if (resizeOptions == GridResizeOptions.ResizeAll)
					{
						// ResizeAll gives every row the changed row's height; the uncovered height
						// comes back negated, so a shortfall becomes a negative remainder that new
						// rows fill below.
						remaining = -this.ResizeAllRows(baseGridRowElement.Props.Height, baseGridElement);
					}
					else
					{
						double heightBelow = 0.0;
						// Sums RealHeight from the changed row to the top row, and the changed
						// row's RealHeight is capped at that sum.
						for (int i = changedRowIndex; i < baseGridElement.Rows.Count; i++)
						{
							BaseGridRowElement baseGridRowElement2 = baseGridElement.Rows[i];
							heightBelow += baseGridRowElement2.Props.RealHeight;
						}
						if (changedRowIndex < baseGridElement.Count - 1)
						{
							baseGridRowElement.Props.RealHeight = ((baseGridRowElement.Props.Height <= heightBelow) ? baseGridRowElement.Props.Height : heightBelow);
							baseGridElement[changedRowIndex].Height = baseGridRowElement.Props.Height;
						}
						else
						{
							// For the top row a shrink is applied straight to RealHeight; a growth
							// leaves RealHeight unchanged and is discarded below.
							if (remaining < 0.0)
							{
								baseGridRowElement.Props.RealHeight += remaining;
							}
							baseGridElement[changedRowIndex].Height = baseGridRowElement.Props.RealHeight;
						}
						if (remaining > 0.0)
						{
							if (changedRowIndex < baseGridElement.Count - 1)
							{
								double totalHeight = 0.0;
								for (int k = changedRowIndex; k < baseGridElement.Count; k++)
								{
									totalHeight += baseGridElement.Rows[k].Props.RealHeight;
								}
								baseGridRowElement.Props.RealHeight = ((baseGridRowElement.Props.Height <= totalHeight) ? baseGridRowElement.Props.Height : totalHeight);
								// Growth is taken from the top rows: whole rows are removed while
								// they fit into the remainder, then the next one is trimmed.
								// Example: a remainder of 1.5 with top rows of 1.0 and 2.02
								// removes the 1.0 row and trims the other to 1.52.
								while (remaining > 1E-05)
								{
									if (baseGridElement.Rows[baseGridElement.Count - 1].Props.RealHeight <= remaining + 1E-05)
									{
										remaining -= baseGridElement.Rows[baseGridElement.Count - 1].Props.RealHeight;
										baseGridElement.RemoveAt(baseGridElement.Count - 1);
										continue;
									}
									baseGridElement.Rows[baseGridElement.Count - 1].Props.RealHeight -= remaining;
									remaining = 0.0;
								}
							}
							else
							{
								remaining = 0.0;
							}
						}
						else if (changedRowIndex < baseGridElement.Count - 1 && baseGridElement.Rows[baseGridElement.Rows.Count - 1].Props.Height > baseGridElement.Rows[baseGridElement.Rows.Count - 1].Props.RealHeight)
						{
							// A shrink below the top is first absorbed by the top row's spare
							// room, Height minus RealHeight. Example: a remainder of -0.5 with
							// 0.22 spare fills the top row up to its Height and leaves -0.28.
							double spare = baseGridElement.Rows[baseGridElement.Rows.Count - 1].Props.Height - baseGridElement.Rows[baseGridElement.Rows.Count - 1].Props.RealHeight;
							if (remaining + spare + 1E-05 > 0.0)
							{
								baseGridElement.Rows[baseGridElement.Rows.Count - 1].Props.RealHeight -= remaining;
								remaining = 0.0;
							}
							else
							{
								baseGridElement.Rows[baseGridElement.Rows.Count - 1].Props.RealHeight = baseGridElement.Rows[baseGridElement.Rows.Count - 1].Props.Height;
								remaining += spare;
							}
							baseGridElement[baseGridElement.Rows.Count - 1].Height = baseGridElement.Rows[baseGridElement.Rows.Count - 1].Props.RealHeight;
						}
					}
					BasePropertiesCollList rowPropsList = null;
					// Any shrink still left is filled with new rows of at most the net element
					// height plus the gaps, until the remainder is zero or equals the combined
					// gaps. Example: -0.28 adds a row of 0.28 + 0.02 = 0.30 and leaves 0.02, which
					// equals the gaps and ends the loop.
					while (System.Math.Abs(remaining) - 1E-05 > 0.0)
					{
						if (System.Math.Abs(remaining - (this.elementDistanceY[0] + this.elementDistanceY[1])) < 1E-05)
						{
							break;
						}
						if (rowPropsList == null)
						{
							rowPropsList = this.CreateRowPropsList();
						}
						double newRowHeight = (-remaining > this.elementHeight) ? this.elementHeight : (-remaining);
						newRowHeight += this.elementDistanceY[0] + this.elementDistanceY[1];
						remaining += newRowHeight;
						this.AppendRow(baseGridElement, rowPropsList, newRowHeight);
						baseGridElement.Rows[baseGridElement.Rows.Count - 1].Props.Borders[1] = this.elementDistanceY[1];
					}
				}
				if (changedColumnIndex > -1)
				{
					BaseGridColumnElement baseGridColumnElement = baseGridElement.Columns[changedColumnIndex];
					if (resizeOptions == GridResizeOptions.ResizeAll)
					{
						// ResizeAll for columns gives every column the changed column's width,
						// then pads each row on the right with new fields of at most the gross
						// element width until the uncovered width is used up.
						double remainingWidth = this.ResizeAllColumns(baseGridColumnElement.Props.Width, baseGridElement);
						for (int l = 0; l < baseGridElement.Count; l++)
						{
							double missingWidth = remainingWidth;
							BaseGridRowElement baseGridRowElement3 = baseGridElement.Rows[l];
							while (missingWidth > 1E-05)
							{
								GridField gridField = baseGridRowElement3.Fields.GridFields[baseGridRowElement3.Fields.GridFields.Count - 1] as GridField;
								// A new field sits to the right of the current last field.
								// Example: 1 missing with a gross width of 2 gives a field of
								// width 1 centered half the last field's width plus 0.5 to the
								// right of that field's center.
								double halfWidth = (missingWidth <= this.ElementWidthTotal) ? (missingWidth / 2.0) : (this.ElementWidthTotal / 2.0);
								Vector3 fieldCenter = new Vector3(gridField.Center);
								fieldCenter.x += gridField.Width / 2.0 + halfWidth;
								GridField gridField2 = this.AddField((missingWidth <= this.ElementWidthTotal) ? missingWidth : this.ElementWidthTotal, baseGridRowElement3.Props.Height, fieldCenter, baseGridRowElement3.Fields.Index, baseGridRowElement3.Fields.GridFields.Count);
								baseGridRowElement3.Fields.GridFields.Add(gridField2);
								gridField2.GrossWidth = ((BaseGridProperties)baseGridElement.Props).ElementWidth;
								double step = (missingWidth > this.ElementWidthTotal) ? this.ElementWidthTotal : missingWidth;
								missingWidth -= step;
							}
						}
					}
					else
					{
						baseGridColumnElement.Column.Width = baseGridColumnElement.Props.Width;
						// widthDifference is positive when the column grew and negative when it
						// shrank. Inner columns take the new width as their real width straight
						// away.
						double widthDifference = baseGridColumnElement.Props.Width - baseGridColumnElement.Props.RealWidth;
						if (changedColumnIndex < baseGridElement.Columns.Count - 1)
						{
							baseGridColumnElement.Props.RealWidth = baseGridColumnElement.Props.Width;
						}
						else if (widthDifference < 0.0)
						{
							if (baseGridColumnElement.Props.Width >= baseGridColumnElement.Props.RealWidth)
							{
								widthDifference = 0.0;
							}
							else
							{
								widthDifference = baseGridColumnElement.Props.Width - baseGridColumnElement.Props.RealWidth;
								baseGridColumnElement.Props.RealWidth = baseGridColumnElement.Props.Width;
							}
						}
						if (widthDifference < 0.0)
						{
							// Shrinking an inner column: in every row the changed field loses that
							// width, and the freed width goes to the right end, first into the
							// last field's spare room (GrossWidth minus Width), then into new
							// fields.
							if (changedColumnIndex < baseGridElement.Columns.Count - 1)
							{
								for (int m = 0; m < baseGridElement.Count; m++)
								{
									double missingWidth = -widthDifference;
									BaseGridRowElement baseGridRowElement4 = baseGridElement.Rows[m];
									baseGridRowElement4.Fields.GridFields[changedColumnIndex].Width += widthDifference;
									GridField gridField3 = baseGridRowElement4.Fields.GridFields[baseGridRowElement4.Fields.GridFields.Count - 1] as GridField;
									BaseGridColumnElement baseGridColumnElement2 = baseGridElement.Columns[baseGridElement.Columns.Count - 1];
									if (gridField3.GrossWidth > gridField3.Width)
									{
										double spareWidth = gridField3.GrossWidth - gridField3.Width;
										if (spareWidth >= missingWidth)
										{
											// The last column's real width is changed only while
											// handling row 0, because a single column element
											// serves all rows.
											if (m == 0)
											{
												baseGridColumnElement2.Props.RealWidth += missingWidth;
											}
											missingWidth = 0.0;
										}
										else
										{
											if (m == 0)
											{
												baseGridColumnElement2.Props.RealWidth = gridField3.GrossWidth;
												baseGridColumnElement2.Props.Width = gridField3.GrossWidth;
											}
											missingWidth -= spareWidth;
										}
									}
									// The last field is widened to the column's real width with
									// its left edge kept: the center moves by half the width
									// change.
									gridField3.Center.Translate((baseGridColumnElement2.Props.RealWidth - gridField3.Width) / 2.0, 0.0, 0.0);
									gridField3.Width = baseGridColumnElement2.Props.RealWidth;
									while (missingWidth > 1E-05)
									{
										double halfWidth = (missingWidth <= this.ElementWidthTotal) ? (missingWidth / 2.0) : (this.ElementWidthTotal / 2.0);
										Vector3 fieldCenter2 = new Vector3(gridField3.Center);
										fieldCenter2.x += gridField3.Width / 2.0 + halfWidth;
										GridField gridField4 = this.AddField((missingWidth <= this.ElementWidthTotal) ? missingWidth : this.ElementWidthTotal, baseGridRowElement4.Props.Height, fieldCenter2, baseGridRowElement4.Fields.Index, baseGridRowElement4.Fields.GridFields.Count);
										baseGridRowElement4.Fields.GridFields.Add(gridField4);
										gridField4.GrossWidth = ((BaseGridProperties)baseGridElement.Props).ElementWidth;
										double step = (missingWidth > this.ElementWidthTotal) ? this.ElementWidthTotal : missingWidth;
										missingWidth -= step;
									}
								}
							}
							else
							{
								// Shrinking the last column: each row's field shrinks with its
								// left edge fixed, and a new field fills the freed width to its
								// right. Example: center 4.5, width 1 and a difference of -0.4
								// give center 4.3 and width 0.6, plus a new field of 0.4 centered
								// at 4.8.
								for (int n = 0; n < baseGridElement.Count; n++)
								{
									BaseGridRowElement baseGridRowElement5 = baseGridElement.Rows[n];
									GridField gridField5 = baseGridRowElement5.Fields.GridFields[changedColumnIndex] as GridField;
									gridField5.Center.Translate(widthDifference / 2.0, 0.0, 0.0);
									gridField5.Width += widthDifference;
									Vector3 fieldCenter3 = new Vector3(gridField5.Center);
									fieldCenter3.x += gridField5.Width / 2.0 - widthDifference / 2.0;
									GridField gridField6 = this.AddField(-widthDifference, baseGridRowElement5.Props.Height, fieldCenter3, baseGridRowElement5.Fields.Index, baseGridRowElement5.Fields.GridFields.Count);
									baseGridRowElement5.Fields.GridFields.Add(gridField6);
								}
							}
						}
						else if (changedColumnIndex < baseGridElement.Columns.Count - 1)
						{
							// Growing an inner column: each row's field takes the column width and
							// moves right by the difference, and the growth is taken from the
							// right end. Last fields are removed while they are narrower than what
							// is left to absorb, then the next last one is shortened with its left
							// edge kept. Example: a growth of 0.3 against a last field of width 1
							// leaves it 0.7 wide.
							for (int rowIndex = 0; rowIndex < baseGridElement.Count; rowIndex++)
							{
								double shift = widthDifference;
								double columnWidth = baseGridElement.Columns[changedColumnIndex].Props.Width;
								GridField gridField7 = baseGridElement.Rows[rowIndex].Fields.GridFields[changedColumnIndex] as GridField;
								if (gridField7 != null)
								{
									gridField7.Width = columnWidth;
									gridField7.GrossWidth = columnWidth;
									gridField7.Center.Translate(shift, 0.0, 0.0);
									while (shift > 0.0)
									{
										GridField gridField8 = baseGridElement.Rows[rowIndex].Fields.GridFields[baseGridElement.Rows[rowIndex].Fields.GridFields.Count - 1] as GridField;
										if (gridField8 != null)
										{
											shift -= gridField8.Width;
											if (shift > 1E-05)
											{
												baseGridElement.Rows[rowIndex].Fields.GridFields.RemoveAt(baseGridElement.Rows[rowIndex].Fields.GridFields.Count - 1);
												continue;
											}
											baseGridElement.Columns[baseGridElement.Columns.Count - 1].Props.RealWidth = -shift;
											gridField8.Center.Translate((baseGridElement.Columns[baseGridElement.Columns.Count - 1].Props.RealWidth - gridField8.Width) / 2.0, 0.0, 0.0);
											gridField8.Width = -shift;
										}
									}
								}
							}
						}
					}
				}
			}
			if (baseGridElement != null)
			{
				// Runs whenever the parent is a grid, even when the difference was too small for
				// any change.
				baseGridElement.Rebuild(true);
				baseGridElement.CreateAnchorPoints();
			}
		}

		/// <summary>
		/// Adds a row above the current top row. The new centers lie half of each row's height
		/// above the previous row's centers, and the fields copy the previous row's widths column
		/// by column. Needs an existing row with at least as many fields as there are columns. Each
		/// field is created with the nominal row height, then set to the actual one.
		/// </summary>
		private void AppendRow(BaseGridElement grid, BasePropertiesCollList rowPropsList, double height)
		{
			BaseGridRowElement baseGridRowElement = this.AddRowElement(rowPropsList, grid, grid.Count, height, false);
			baseGridRowElement.Props.RealHeight = height;
			baseGridRowElement.Props.Height = this.ElementHeightTotal;
			// After AddRowElement the new row is last, so Count - 2 is the previous top row.
			GridRowBase gridRowBase = grid[grid.Count - 2];
			Vector3 fieldCenter = new Vector3(gridRowBase.GridFields[0].Center);
			fieldCenter.y += height / 2.0 + gridRowBase.Height / 2.0;
			double leftX = fieldCenter.x;
			for (int i = 0; i < grid.Columns.Count; i++)
			{
				double width = gridRowBase.GridFields[i].Width;
				fieldCenter.x = leftX + width / 2.0;
				leftX += width;
				GridField gridField = this.AddField(width, baseGridRowElement.Props.Height, fieldCenter, baseGridRowElement.Fields.Index, i);
				gridField.Height = height;
				baseGridRowElement.Fields.GridFields.Add(gridField);
			}
		}

		/// <summary>
		/// Optionally rebuilds the column lists without touching their heights, then repositions
		/// every field and recomputes the border lines. Positions come first because the lines read
		/// the field edges.
		/// </summary>
		public void UpdateGridLayout(bool rebuildColumns)
		{
			BaseGridElement baseGridElement = base.Parent as BaseGridElement;
			if (baseGridElement == null)
			{
				return;
			}
			if (rebuildColumns)
			{
				this.UpdateColumns(baseGridElement, false);
			}
			this.UpdateFieldPositions();
			this.BuildBorderLines(baseGridElement);
		}

		/// <summary>
		/// Cuts the texture image into one bitmap per field, mapping the grid's net area (gaps left
		/// out) onto the image at a single pixels-per-unit scale. Each tile starts at the sum of
		/// the net widths of the fields to its left in the row and the net heights of the fields
		/// below it in the same column.
		/// </summary>
		public void BuildPictureFacade()
		{
			BaseGridElement baseGridElement = base.Parent as BaseGridElement;
			if (baseGridElement == null)
			{
				return;
			}
			// The using block disposes the source image, while the tile bitmaps stay on the
			// fields.
			using (Bitmap bitmap = new Bitmap(this.texture))
			{
				// Rotate180FlipX amounts to a vertical flip, which lines image row 0 up with the
				// lowest grid row, row 0.
				bitmap.RotateFlip(RotateFlipType.Rotate180FlipX);
				// Widest row and tallest column in net units; the extra zero gives Max an element
				// when there are no rows or columns.
				double maxRowWidth = baseGridElement.Rows.Select((BaseGridRowElement b) => b.Fields.GridFields.Sum((BaseGridField f) => f.Width - ((GridField)f).DistanceX[0] - ((GridField)f).DistanceX[1])).Concat(new double[1]).Max();
				double maxColumnHeight = baseGridElement.Columns.Select((BaseGridColumnElement b) => b.Column.GridFields.Sum((BaseGridField f) => f.Height - ((GridField)f).DistanceY[0] - ((GridField)f).DistanceY[1])).Concat(new double[1]).Max();
				int scaleX = (int)System.Math.Round(bitmap.Width / maxRowWidth);
				int scaleY = (int)System.Math.Round(bitmap.Height / maxColumnHeight);
				// The smaller scale is used for both axes. Example: 1000 by 800 pixels over 5 by 4
				// units gives 200 for both, and a field with a net width of 0.98 becomes a
				// 196-pixel tile.
				int scale = (scaleY >= scaleX) ? scaleX : scaleY;
				for (int i = 0; i < baseGridElement.Rows.Count; i++)
				{
					BaseGridRowElement baseGridRowElement = baseGridElement.Rows[i];
					for (int j = 0; j < baseGridRowElement.Fields.GridFields.Count; j++)
					{
						GridField gridField = baseGridRowElement.Fields.GridFields[j] as GridField;
						int width = (int)System.Math.Round((gridField.Width - gridField.DistanceX[0] - gridField.DistanceX[1]) * (double)scale);
						int height = (int)System.Math.Round((gridField.Height - gridField.DistanceY[0] - gridField.DistanceY[1]) * (double)scale);
						gridField.FieldTexture = new Bitmap(width, height, bitmap.PixelFormat);
						gridField.FieldTexture.SetResolution(bitmap.HorizontalResolution, bitmap.VerticalResolution);
						double offsetX = 0.0;
						if (j > 0)
						{
							for (int k = j - 1; k >= 0; k--)
							{
								GridField gridField2 = baseGridElement.Rows[i].Fields.GridFields[k] as GridField;
								offsetX += baseGridElement.Rows[i].Fields.GridFields[k].Width - gridField2.DistanceX[0] - gridField2.DistanceX[1];
							}
						}
						int srcX = (int)System.Math.Round(offsetX * (double)scale);
						double offsetY = 0.0;
						if (i > 0)
						{
							for (int l = i - 1; l >= 0; l--)
							{
								GridField gridField3 = baseGridElement.Rows[l].Fields.GridFields[j] as GridField;
								offsetY += baseGridElement.Rows[l].Fields.GridFields[j].Height - gridField3.DistanceY[0] - gridField3.DistanceY[1];
							}
						}
						int srcY = (int)System.Math.Round(offsetY * (double)scale);
						using (Graphics graphics = Graphics.FromImage(gridField.FieldTexture))
						{
							// Copies a block of the tile's size from the computed source offset
							// into the tile's origin.
							graphics.DrawImage(bitmap, new Rectangle(0, 0, width, height), new Rectangle(srcX, srcY, width, height), GraphicsUnit.Pixel);
						}
					}
				}
			}
		}

		/// <summary>
		/// rebuildElements becomes true when the net element width or height differs from newProps
		/// by more than 1E-05. The result is true when that holds or when any border of contours[0]
		/// differs. The flag is set on this object, so a later parameterless BuildCrossGrid on it
		/// resets the fields.
		/// </summary>
		public virtual bool SetUpdateState(BaseGridProperties newProps)
		{
			this.rebuildElements = (System.Math.Abs(newProps.elementWidth - this.elementWidth) > 1E-05 || System.Math.Abs(newProps.elementHeight - this.elementHeight) > 1E-05);
			return this.rebuildElements || System.Math.Abs(newProps.contours[0].LeftBorder - this.contours[0].LeftBorder) > 1E-05 || System.Math.Abs(newProps.contours[0].RightBorder - this.contours[0].RightBorder) > 1E-05 || System.Math.Abs(newProps.contours[0].LowerBorder - this.contours[0].LowerBorder) > 1E-05 || System.Math.Abs(newProps.contours[0].UpperBorder - this.contours[0].UpperBorder) > 1E-05;
		}

		/// <summary>
		/// Creates three default materials, the grid's common one followed by two profile
		/// materials, which rows and columns read at indexes 1 and 2. Each gets a texture transform
		/// scaled by the inverse of its physical texture size, e.g. 0.5 by 0.25 gives 2 and 4. A
		/// transform is appended even when the material is null, so the list grows by three on
		/// every call.
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			AECMaterial aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatGridCommon"), false, true);
			Transform3D transform3D = new Transform3D();
			if (aECMaterial != null)
			{
				base.materials.Add(aECMaterial);
				aECMaterial.LoadVisuMaterial();
				if (aECMaterial.VisuMaterial != null && aECMaterial.VisuMaterial.BaseTexture != null && System.Math.Abs(aECMaterial.VisuMaterial.BaseTexture.PhysicalWidth) > 1E-05 && System.Math.Abs(aECMaterial.VisuMaterial.BaseTexture.PhysicalHeight) > 1E-05)
				{
					transform3D.Scale(1.0 / aECMaterial.VisuMaterial.BaseTexture.PhysicalWidth, 1.0 / aECMaterial.VisuMaterial.BaseTexture.PhysicalHeight);
				}
			}
			this.textureTransformList.Add(transform3D);
			aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatProfile"), false, true);
			transform3D = new Transform3D();
			if (aECMaterial != null)
			{
				base.materials.Add(aECMaterial);
				aECMaterial.LoadVisuMaterial();
				if (aECMaterial.VisuMaterial != null && aECMaterial.VisuMaterial.BaseTexture != null && System.Math.Abs(aECMaterial.VisuMaterial.BaseTexture.PhysicalWidth) > 1E-05 && System.Math.Abs(aECMaterial.VisuMaterial.BaseTexture.PhysicalHeight) > 1E-05)
				{
					transform3D.Scale(1.0 / aECMaterial.VisuMaterial.BaseTexture.PhysicalWidth, 1.0 / aECMaterial.VisuMaterial.BaseTexture.PhysicalHeight);
				}
			}
			this.textureTransformList.Add(transform3D);
			aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatProfile"), false, true);
			transform3D = new Transform3D();
			if (aECMaterial != null)
			{
				base.materials.Add(aECMaterial);
				aECMaterial.LoadVisuMaterial();
				if (aECMaterial.VisuMaterial != null && aECMaterial.VisuMaterial.BaseTexture != null && System.Math.Abs(aECMaterial.VisuMaterial.BaseTexture.PhysicalWidth) > 1E-05 && System.Math.Abs(aECMaterial.VisuMaterial.BaseTexture.PhysicalHeight) > 1E-05)
				{
					transform3D.Scale(1.0 / aECMaterial.VisuMaterial.BaseTexture.PhysicalWidth, 1.0 / aECMaterial.VisuMaterial.BaseTexture.PhysicalHeight);
				}
			}
			this.textureTransformList.Add(transform3D);
		}
	}
}
