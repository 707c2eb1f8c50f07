/*
 * Holds the settings of a rectangular grid of fields laid over a surface element and turns them
 * into rows, columns and clipped field surfaces of the parent grid element. BuildCrossGrid is the
 * main path. It measures the parent's outline in its local frame and derives row and column counts
 * and sizes. It then creates or reuses row and column elements and clips every field against the
 * outline and its openings through _dispatchGridFieldInternal. ReDimCrossGrid and the resize
 * helpers adjust an existing layout after one row or column changes, while UpdateFieldPolys and
 * DispatchChangedGridField only re-clip the current fields. Settings travel through the copy
 * constructor, CopyValuesTo, binary serialization and configuration defaults, each of which lists
 * the grid fields by hand.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Linq;
using Brivelin.CyCore;
using Brivelin.CyCore.Actions;
using Brivelin.CyCore.Grids;
using Brivelin.CyCore.Hatchures;
using Brivelin.CyCore.Collections;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyAEC.Elements.Profile;
using Brivelin.CyAEC.Elements.Surfaces;
using Brivelin.CyAEC.Extensions;
using Brivelin.CyAEC.Materials;
using Brivelin.CyCore.Document;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.Visual;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.Configuration;
using Brivelin.PrilaZo.Wrapper;
using Brivelin.PrilaZo.Units;
using static Brivelin.CyMath.Util;

namespace Brivelin.CyAEC.Elements.Grids
{
	/// <summary>
	/// GetObjectData and the protected SerializationInfo constructor must agree on every key name
	/// and value type.
	/// </summary>
	[Serializable]
	public class BaseGridProperties : BaseSurfaceProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// Default trailing gap, used as the second entry of both distance arrays and as the
		/// fallback in ReadDefaults.
		/// </summary>
		private const double elementMinimalGap = .02;
		/// <summary>
		/// One texture transform per default material, filled by CreateDefaultMaterials in the same
		/// order as the materials; this class neither copies nor serializes it.
		/// </summary>
		private Transform3DList textureTransformList = new Transform3DList();
		private bool averageGridX;
		private bool averageGridY;
		/// <summary>
		/// AlignmentX and AlignmentY choose where BuildCrossGrid puts the partial column or row;
		/// the element alignments are only stored, copied and persisted in this class.
		/// </summary>
		private GridAlignment alignmentX;
		private GridAlignment alignmentY;
		private GridAlignment elementAlignmentX;
		private GridAlignment elementAlignmentY;
		
		/// <summary>
		/// Stored relative to the profile folder; the ProfileFileH and ProfileFileV getters return
		/// the absolute path.
		/// </summary>
		private string profileFileH;
		private string profileFileV;
		private HatchFillProperties elementFillProps = new HatchFillProperties(FillStyle.Transparent, Color.Transparent);
		private LineProperties elementLineProps = new LineProperties(0, Color.Black);
		private Color cellColor = Color.SteelBlue;
		/// <summary>
		/// Two-entry gap arrays. Entry [0] insets the left or bottom edge of a field and entry [1]
		/// insets the right or top edge, either directly or after being copied into column borders.
		/// With the defaults {0, 0.02}, a field centred at x 0.5 and 1 wide clips from 0 to 0.98.
		/// </summary>
		private double[] elementDistanceX = new double[2] { 0.0, elementMinimalGap };
		private double[] elementDistanceY = new double[2] { 0.0, elementMinimalGap };
		/// <summary>
		/// Net element sizes; ElementHeightTotal and ElementWidthTotal add both gaps.
		/// </summary>
		private double elementHeight = 2;
		private double elementWidth = 1;
		private double elementDepth = .1;
		/// <summary>
		/// Recounted only by _disaptchGridColsAndRows, as the number of fields in state Active.
		/// </summary>
		private int activeFieldsCount;
		private string texture;
		private bool useHorizontalProfiles;
		private bool useVerticalProfiles;
		private double parentDepth;
		private bool ignoreOpenings;
		/// <summary>
		/// Set by SetUpdateState when element width or height changes and cleared at the end of
		/// BuildCrossGrid. The parameterless BuildCrossGrid passes it as resetElements. It is not
		/// serialized.
		/// </summary>
		private bool rebuildElements;

		/// <summary>
		/// Copies the line and fill settings into this instance's own objects, then the grid
		/// values. The distance arrays end up shared with source because _copyGridValuesTo assigns
		/// the array references.
		/// </summary>
		public BaseGridProperties(BaseGridProperties source)
			: base(source)
		{
			source.elementLineProps.CopyValuesTo(elementLineProps);
			source.elementFillProps.CopyValuesTo(elementFillProps);
			source._copyGridValuesTo(this);
		}

		public BaseGridProperties(Type type, int subType)
			: base(type, subType, null, false)
		{
		}

		public BaseGridProperties()
			: this(typeof(BaseGridElement), 0)
		{
		}

		/// <summary>
		/// Reads the keys written by GetObjectData. The first group uses direct lookups, so a
		/// missing key throws, and the empty catch leaves that field and every later one at its
		/// initializer value. The enumerator loop assigns only the keys it finds, so texture, the
		/// profile flags, parentDepth and ignoreOpenings may be absent.
		/// </summary>
		protected BaseGridProperties(SerializationInfo info, StreamingContext context) : base(info, context) {
			try {
				elementDistanceX = (double[])info.GetValue("elementDistanceX", typeof(double[]));
				elementDistanceY = (double[])info.GetValue("elementDistanceY", typeof(double[]));
				elementWidth = info.GetDouble("elementWidth");
				elementHeight = info.GetDouble("elementHeight");
				elementDepth = info.GetDouble("elementDepth");
				averageGridX = info.GetBoolean("averageGridX");
				averageGridY = info.GetBoolean("averageGridY");
				// Enums are stored as int, matching the casts in GetObjectData.
				alignmentX = (GridAlignment)info.GetInt32("alignmentX");
				alignmentY = (GridAlignment)info.GetInt32("alignmentY");
				elementAlignmentX = (GridAlignment)info.GetInt32("elementAlignmentX");
				elementAlignmentY = (GridAlignment)info.GetInt32("elementAlignmentY");
				cellColor = (Color)info.GetValue("cellColor", typeof(Color));
				elementLineProps = (LineProperties)info.GetValue("elementLineProps", typeof(LineProperties));
				elementFillProps = (HatchFillProperties)info.GetValue("elementFillProps", typeof(HatchFillProperties));
				profileFileH = info.GetString("profileFileH");
				profileFileV = info.GetString("profileFileV");
				activeFieldsCount = info.GetInt32("activeFieldsCount");
				SerializationInfoEnumerator en = info.GetEnumerator();

				while (en.MoveNext()) {
					switch (en.Name) {
						case "texture":
							texture = (string)en.Value;
							break;
						case "useHorizontalProfiles":
							useHorizontalProfiles = (bool)en.Value;
							break;
						case "useVerticalProfiles":
							useVerticalProfiles = (bool)en.Value;
							break;
						case "parentDepth":
							parentDepth = (double)en.Value;
							break;
						case "ignoreOpenings":
							ignoreOpenings = (bool)en.Value;
							break;
					}
				}
			} catch { }
		}

		/// <summary>
		/// Copies base data, line and fill settings and grid values into another
		/// BaseGridProperties. Copying onto itself returns at once, and any other destination type
		/// throws.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination) {
			if (destination == null)
				throw new BaseArgumentNullException("destination");

			if (destination == this)
				return;

			BaseGridProperties dest = destination as BaseGridProperties;
			if (dest == null)
				throw new BaseArgumentException("Parameter has not type 'SurfaceProperties'.", "destination");

			base.CopyValuesTo(destination);
			// Line and fill objects are copied member by member into the destination's own
			// instances rather than replacing them.
			elementLineProps.CopyValuesTo(dest.elementLineProps);
			elementFillProps.CopyValuesTo(dest.elementFillProps);

			_copyGridValuesTo(dest);
		}

		public override object Clone() {
			return new BaseGridProperties(this);
		}

		public override Transform3DList TextureTransformList => textureTransformList;

		/// <summary>
		/// Returns the stored array itself, so changing its entries changes this object and every
		/// copy that shares the array.
		/// </summary>
		public double[] ElementDistanceX {
			get { return elementDistanceX; }
			set { elementDistanceX = value; }
		}

		public double[] ElementDistanceY {
			get { return elementDistanceY; }
			set { elementDistanceY = value; }
		}

		public double ElementWidth {
			get { return elementWidth; }
			set { elementWidth = value; }
		}

		public double ElementHeight {
			get { return elementHeight; }
			set { elementHeight = value; }
		}

		/// <summary>
		/// Row pitch; with the defaults it is 2 + 0 + 0.02 = 2.02.
		/// </summary>
		public double ElementHeightTotal => elementHeight + elementDistanceY[0] + elementDistanceY[1];

		/// <summary>
		/// Column pitch; with the defaults it is 1 + 0 + 0.02 = 1.02.
		/// </summary>
		public double ElementWidthTotal => elementWidth + elementDistanceX[0] + elementDistanceX[1];

		public double ElementDepth {
			get { return elementDepth; }
			set { elementDepth = value; }
		}

		public bool AverageGridX {
			get { return averageGridX; }
			set { averageGridX = value; }
		}

		public bool AverageGridY {
			get { return averageGridY; }
			set { averageGridY = value; }
		}

		public GridAlignment AlignmentX {
			get { return alignmentX; }
			set { alignmentX = value; }
		}

		public GridAlignment AlignmentY {
			get { return alignmentY; }
			set { alignmentY = value; }
		}

		public GridAlignment ElementAlignmentX {
			get { return elementAlignmentX; }
			set { elementAlignmentX = value; }
		}

		public GridAlignment ElementAlignmentY {
			get { return elementAlignmentY; }
			set { elementAlignmentY = value; }
		}

		public Color CellColor {
			get { return cellColor; }
			set { cellColor = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strElementFillProps", AssignablePropertyType.Composite)]
		public HatchFillProperties ElementFillProps => elementFillProps;

		/// <summary>
		/// An empty value clears the stored path. A non-empty value is converted to a relative
		/// profile path and kept only if that conversion gives a non-empty string; otherwise the
		/// previous path stays.
		/// </summary>
		public string ProfileFileH {
			get {
				if (string.IsNullOrEmpty(profileFileH))
					return string.Empty;

				return ProfileLoader.GetAbsoluteProfilePath(profileFileH);
			}
			set {
				if (string.IsNullOrEmpty(value)) {
					
					profileFileH = value;
					return;
				}

				string dataPath = ProfileLoader.GetRelativeProfilePath(value);
				if (!string.IsNullOrEmpty(dataPath))
					profileFileH = dataPath;
			}
		}

		public string ProfileFileV {
			get {
				if (string.IsNullOrEmpty(profileFileV))
					return string.Empty;

				return ProfileLoader.GetAbsoluteProfilePath(profileFileV);
			}
			set {
				if (string.IsNullOrEmpty(value)) {
					
					profileFileV = value;
					return;
				}

				string dataPath = ProfileLoader.GetRelativeProfilePath(value);
				if (!string.IsNullOrEmpty(dataPath))
					profileFileV = dataPath;
			}
		}

		/// <summary>
		/// Read-only; refreshed by _disaptchGridColsAndRows.
		/// </summary>
		public int ActiveFieldsCount => activeFieldsCount;

		public string Texture {
			get { return texture; }
			set { texture = value; }
		}

		public double ParentDepth {
			get { return parentDepth; }
			set { parentDepth = value; }
		}

		public bool IgnoreOpenings {
			get { return ignoreOpenings; }
			set { ignoreOpenings = value; }
		}

		public bool UseVerticalProfiles {
			get { return useVerticalProfiles; }
			set { useVerticalProfiles = value;  }
		}

		public bool UseHorizontalProfiles {
			get { return useHorizontalProfiles; }
			set { useHorizontalProfiles = value; }
		}

		public bool RebuildElements {
			get { return rebuildElements; }
			set { rebuildElements = value; }
		}

		/// <summary>
		/// Adds no pages; it returns false only when args is null.
		/// </summary>
		public virtual bool AddDialogPages(CyDialogPageArgs args) {
			if (args == null)
				return false;

			return true;
		}

		/// <summary>
		/// Writes every grid field except rebuildElements and the texture transform list; the keys
		/// must match the deserializing constructor.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("elementDistanceX", elementDistanceX);
			info.AddValue("elementDistanceY", elementDistanceY);
			info.AddValue("elementHeight", elementHeight);
			info.AddValue("elementWidth", elementWidth);
			info.AddValue("elementDepth", elementDepth);
			info.AddValue("alignmentX", (int)alignmentX);
			info.AddValue("elementAlignmentX", (int)elementAlignmentX);
			info.AddValue("elementAlignmentY", (int)elementAlignmentY);
			info.AddValue("alignmentY", (int)alignmentY);
			info.AddValue("averageGridX", averageGridX);
			info.AddValue("averageGridY", averageGridY);
			info.AddValue("cellColor", cellColor);
			info.AddValue("elementFillProps", elementFillProps);
			info.AddValue("elementLineProps", elementLineProps);
			info.AddValue("profileFileH", profileFileH);
			info.AddValue("profileFileV", profileFileV);
			info.AddValue("activeFieldsCount", activeFieldsCount);
			info.AddValue("texture", texture);
			info.AddValue("useHorizontalProfiles", useHorizontalProfiles);
			info.AddValue("useVerticalProfiles", useVerticalProfiles);
			info.AddValue("parentDepth", parentDepth);
			info.AddValue("ignoreOpenings", ignoreOpenings);
		}

		/// <summary>
		/// Copies every grid field, rebuildElements included. The distance arrays are assigned by
		/// reference, so source and destination share them afterwards.
		/// </summary>
		private void _copyGridValuesTo(BaseGridProperties destination) {
			destination.elementDistanceX = elementDistanceX;
			destination.elementDistanceY = elementDistanceY;
			destination.elementHeight = elementHeight;
			destination.elementWidth = elementWidth;
			destination.elementDepth = elementDepth;
			destination.averageGridX = averageGridX;
			destination.averageGridY = averageGridY;
			destination.alignmentX = alignmentX;
			destination.alignmentY = alignmentY;
			destination.elementAlignmentX = elementAlignmentX;
			destination.elementAlignmentY = elementAlignmentY;
			destination.cellColor = cellColor;
			destination.profileFileH = profileFileH;
			destination.profileFileV = profileFileV;
			destination.activeFieldsCount = activeFieldsCount;
			destination.texture = texture;
			destination.useHorizontalProfiles = useHorizontalProfiles;
			destination.useVerticalProfiles = useVerticalProfiles;
			destination.parentDepth = parentDepth;
			destination.ignoreOpenings = ignoreOpenings;
			destination.rebuildElements = rebuildElements;
		}

		/// <summary>
		/// Removes the grid from the view manager and refreshes its openings and solid geometry. It
		/// then re-clips each row's fields against the local outline, rebuilds the visualization
		/// and reinserts the grid.
		/// </summary>
		internal void DispatchChangedGridField() {
			var grid = this.Parent as BaseGridElement;
			if (grid == null)
				return;

			grid.Document.ViewManRemove(grid, false);
			grid.UpdateOpenings(false);
			grid.ConstructSolidGeometry();
			// The outlines are computed once, after ConstructSolidGeometry and in the grid's local
			// frame, and every field shares them.
			var contourList = _getModifiedContours(grid);
			foreach (BaseGridRowElement row in grid.Rows) {
				foreach (BaseGridField field in row.Fields.GridFields) {
					_dispatchGridFieldInternal((GridField)field, contourList);
				}
			}

			grid.CreateVisualizationObject();
			grid.Document.ViewManInsert(grid, false);
		}

		/// <summary>
		/// Re-lays out the existing fields without changing any counts. Rows are stacked upward
		/// from the bounding-box minimum using each row's RealHeight, fields are placed left to
		/// right by their own widths, and each field is re-clipped. Null rows or columns are
		/// skipped.
		/// </summary>
		private void _dispatchGridFieldABase() {
			var grid = Parent as BaseGridElement;
			var contourList = new Poly2ExList();
			if (grid == null)
				return;
			// Create Grid Fields
			var bBox = _getModifiedBBox(grid);
			for (int i = 0 ;  i < grid.Rows.Count; i++) {
				if (grid.Rows[i] == null) continue;

				double left = bBox.min.x;
				grid[i].Height = grid.Rows[i].Props.RealHeight;
				// min.y moves twice by half the row height, first to the row centre and then to
				// the next row's bottom. Rows 2.02 high starting at y 0 get centres 1.01 and 3.03.
				bBox.min.y += grid[i].Height / 2;

				var center = new Vector3(bBox.min.x, bBox.min.y, 0.02);
				bBox.min.y += grid[i].Height / 2;

				for (int j = 0 ; j < grid.Columns.Count ; j++) {
					if (grid.Columns[j] == null) continue;

					var gf = grid[i].GridFields[j] as GridField;
					// Indices and height are refreshed before clipping because
					// _dispatchGridFieldInternal looks up row and column by these indices and
					// builds its rectangle from the height.
					gf.SetIndices(i, j);
					var width = grid.Columns[j].Props.RealWidth;
					width = gf.Width;
					gf.Center.x = left + gf.Width / 2;
					gf.Center.y = center.y;

					left += width;

					gf.Height = grid[i].Height;
					_dispatchGridFieldInternal(gf, _getModifiedContours(grid));
					contourList.AddRange(gf.Surfaces);
				} // for j
			} // for i

		}



		/// <summary>
		/// Copies each outline with its holes and moves it into the grid's local frame with the
		/// inverse transformation. The code treats index 0 of each Poly3Ex as the outer contour.
		/// With ignoreOpenings only that contour is kept, so the hole pass in
		/// _dispatchGridFieldInternal finds nothing.
		/// </summary>
		private Poly3ExList _getModifiedContours(BaseGridElement bgel) {
			var list = new Poly3ExList();
			foreach (Poly3Ex org in bgel.Contours) {
				var contour = new Poly3Ex();
				for (int i = 0; i < org.Contours.Count; i++) {
					var poly3 = org.Contours[i];
					contour.AddContour(new Poly3(poly3));
					if (ignoreOpenings)
						break;
				}
				contour.Transform(bgel.Transformation.InverseMatrix);
				list.Add(contour);
			}

			return list;
		}

		/// <summary>
		/// Turns a field's cell into clip polygons in gf.Surfaces and sets its state. Deactivated
		/// fields are retried as Active, and Removed fields are left untouched. The cell rectangle
		/// is inset vertically by the row borders and horizontally by the column borders, then
		/// intersected with the outer outlines, and holes that touch the result are merged in by
		/// union. The field ends Deactivated when nothing, or less than 1e-5 of area, remains.
		/// </summary>
		private void _dispatchGridFieldInternal(GridField gf, Poly3ExList contourList) {
			if (gf.State == FieldState.Deactivated)
				gf.State = FieldState.Active;

			if (gf.State == FieldState.Removed)
				return;
			var polyList = new Poly2List();
			var converted = new Poly2ExList();
			// 2D copies of all contours, holes included, indexed like contourList; the hole pass
			// below reads them by the same r and m.
			foreach (Poly3Ex pt in contourList) {
				var px = new Poly2Ex();
				foreach (Poly3 t in pt.Contours)
					px.AddContour(new Poly2(t, AxisType.Oz));
				converted.Add(px);
			}
			var bGridEl = Parent as BaseGridElement;
			var rowProps = bGridEl.Rows[gf.IndexX].Props;
			// Column borders fall back to ElementDistanceX when the index lies beyond Columns, as
			// it does for fields appended before their column element exists.
			var colProps = bGridEl.Columns.Count > gf.IndexY ? bGridEl.Columns[gf.IndexY].Props : null;
			double[] rb = rowProps.Borders;
			double[] cb = colProps != null ? colProps.Borders : ElementDistanceX;
			// Centre (0.5, 1.01), width 1, height 2.02, cb {0, 0.02} and rb {0, 0.02} give left 0,
			// right 0.98, bottom 0 and top 2.0.
			double left = gf.Center.x - gf.Width / 2 + cb[0];
			double right = gf.Center.x + gf.Width / 2 - cb[1];
			double bottom = gf.Center.y - gf.Height / 2 + rb[0];
			double top = gf.Center.y + gf.Height / 2 - rb[1];
			var poly = new Poly2();
			poly.Points.Add(new Vector2(left, bottom));
			poly.Points.Add(new Vector2(left, top));
			poly.Points.Add(new Vector2(right, top));
			poly.Points.Add(new Vector2(right, bottom));
			poly.Closed = true;
			polyList.Add(poly);

			if (polyList[0].PointCount > 2) {
				gf.Surfaces.Clear();
				// Only the outer contour of each outline forms the clip basis; holes are handled
				// later.
				var basis = new Poly2List();
				foreach (Poly3Ex t in contourList) {
					basis.Add(new Poly2(t[0], AxisType.Oz));
				}
				Poly2List temp = null;
				foreach (var poly2 in polyList) {
					// The intersection keeps the part of the cell inside the outline; a cell lying
					// fully outside yields no pieces.
					var tpoly = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(poly2), basis);
					if (tpoly != null && tpoly.Count > 0) {
						if (temp == null)
							temp = new Poly2List();

						temp.AddRange(tpoly);
					}
				}
				Poly2List result = null;
				if (temp != null) {
					result = temp;
				}

				// With no overlap at all the field is deactivated and keeps no pieces.
				if (result == null) {
					polyList.Clear();
					gf.State = FieldState.Deactivated;
				}
				else {
					var cut = false;

					// Pieces after the first are candidates for separate surfaces. Once an overlap
					// test sets cut it stays set, so this loop adds no later piece.
					for (int r = 1; r < result.Count; r++) {
						var outer = result[r];
						for (int m = 0; m < result.Count; m++) {
							var bas = result[m];
							if (outer.IsAnyPointInside(bas) || bas.IsAnyPointInside(outer)) {
								cut = true;
								break;
							}
						}
						if (!cut)
							gf.Surfaces.Add(new Poly2Ex(outer));
					}
					polyList.Clear();
					polyList.AddRange(result);
					// Slivers under 1e-5 of area are dropped, and r-- keeps the index on the
					// element that slid into the removed slot. If the rest sums to zero area the
					// field is deactivated; otherwise all pieces are set clockwise.
					double sum = 0.0;
					for (int r = 0; r < polyList.Count; r++) {
						var temp2 = polyList[r];
						if (Math.Abs(temp2.Area) < 1e-5)
							polyList.RemoveAt(r--);
						else
							sum += temp2.Area;
					}
					if (Math.Abs(sum) > 1e-5) {
						foreach (var temp2 in polyList)
							temp2.Winding = WindingRule.CW;
					}
					else {
						gf.State = FieldState.Deactivated;
					}
				}
				// Hole pass, skipped for deactivated fields and for fields that ignore openings.
				if (gf.State != FieldState.Deactivated && !gf.IgnoreOpenings) {

					var contourList2 = new Poly2List();
					foreach (Poly2 pl in polyList)
						contourList2.Add(new Poly2(pl));

					// contourList2 starts as a copy of the clipped pieces and is replaced by each
					// union result, so each hole works on the output of the one before. Index m
					// starts at 1, so outer contours are never merged.
					for (int r = 0; r < contourList.Count && contourList2 != null; r++) {
						for (int m = 1; m < contourList[r].Contours.Count; m++) {
							var result2 = new Poly2Ex();
							foreach (var pl in contourList2)
								result2.AddContour(pl);
							if (m > 0) // ignore first contour
							{
								var cont = converted[r].Contours[m];
								var found = false;
								// A hole counts when any of the tests shows contact with a current
								// piece. Holes away from the cell are skipped and leave
								// contourList2 unchanged.
								foreach (var pl in contourList2) {
									if (cont.IsAnyPointInside(pl, true, true))
										found = true;
									else if (cont.IsInside(pl))
										found = true;
									else if (cont.IsIntersecting(pl))
										found = true;
									else if (polyList[0].IsIntersecting(cont))
										found = true;
									if (found)
										break;
								}
								if (!found)
									continue;
								var opoly = new Poly2(cont);
								opoly.Winding = WindingRule.CW;
								Poly2Clipper.OperationType type = Poly2Clipper.OperationType.Union;

								contourList2 = Poly2Clipper.Clip(type, result2, new Poly2List { opoly });
							}
							// A null or empty union result deactivates the field and stops work on
							// the remaining holes of this outline.
							if (contourList2 == null || contourList2.Count == 0 || contourList2.GetBBox().IsEmpty) {
								gf.State = FieldState.Deactivated;
								break;
							}
						}
					}
					// Valid result polygons become surfaces with the winding of the first clipped
					// piece.
					foreach (var pt in contourList2 ?? new Poly2List()) {
						var tempPl = new Poly2(pt);
						if (tempPl.IsValid) {
							tempPl.Winding = polyList[0].Winding;
							gf.Surfaces.Add(new Poly2Ex(tempPl));
						}
					}
				}
				// When no surface was added, the clipped pieces themselves are used.
				if (gf.Surfaces.Count == 0) {
					foreach (var pt in polyList) {
						var poly2 = pt;
						gf.Surfaces.Add(new Poly2Ex(poly2));
					}
				}
				if (Math.Abs(gf.Surfaces.Area) < 1e-05)
					gf.State = FieldState.Deactivated;
			}
		}

		/// <summary>
		/// Rebuilds the column lists from the rows. While scanning row 0 it creates missing
		/// columns, or refreshes the width of existing ones and clears their field lists. It then
		/// appends every field of every row to the column of its index and counts the Active
		/// fields. Columns are created only in row 0, so Rows must not be empty and no later row
		/// may hold more fields than row 0. With updateField, existing column heights are reset in
		/// row 0 and summed over all rows.
		/// </summary>
		private void _disaptchGridColsAndRows(BaseGridElement grid, bool updateField) {
			activeFieldsCount = 0;
			var colProps = CreateColumnPropsList();
			// update surface of grid fields
			for (int i = 0 ; i < grid.Rows.Count ; i++) {

				var fields = grid.Rows[i].Fields.GridFields;
				for (int j = 0 ; j < fields.Count ; j++) {
					if (i == 0) {
						if (grid.Columns.Count <= j) {
							BaseGridColumnElement col = AddColumnElement(colProps, grid, j, ElementWidthTotal);
							col.Props.RealWidth = fields[j].Width;
							// New columns get the trailing gap as their right border, and their
							// transformation follows the grid.
							grid.Columns[j].Props.Borders[1] = elementDistanceX[1];
							col.Transformation.CopyValuesFrom(grid.Transformation);
						}
						else {
							grid.Columns[j].Props.RealWidth = fields[j].Width;
							grid.Columns[j].Props.Width = fields[j].Width;
							if (updateField) {
								grid.Columns[j].Props.Borders[1] = elementDistanceX[1];
								grid.Columns[j].Props.Height = 0.0;
								UpdateColumnElement(grid.Columns[j]);
							}
							// Cleared in row 0 and refilled by the Add below for every row.
							grid.Columns[j].Column.GridFields.Clear();
						}
					}
					if (updateField) {
						grid.Columns[j].Props.Height += fields[j].Height;
					}

					grid.Columns[j].Column.GridFields.Add(fields[j]);
					if (fields[j].State == FieldState.Active)
						activeFieldsCount++;
				}

			}
			// update columns: delete excess columns
			if (grid.Columns.Count > grid.Rows[0].Fields.GridFields.Count) {
				// Columns beyond row 0's field count are removed last first: each is detached from
				// its element, its visualization, the document and the grid's children, then
				// dropped from the list.
				while (grid.Columns.Count > grid.Rows[0].Fields.GridFields.Count) {
					int lastIndex = grid.Columns.Count - 1;

					if (grid.Columns[lastIndex] != null) {
						grid.Columns[lastIndex].Delete(false);
						grid.Columns[lastIndex].DisposeVisualizationObject(true);
						grid.Document.Remove(grid.Columns[lastIndex], UndoMode.WithoutUndo);
						grid.RemoveChildElement(grid.Columns[lastIndex], false);
					}
					grid.Columns.RemoveAt(grid.Columns.Count - 1);
				}
			}
			// Positions are reassigned after trimming; a single column ends up Last because the
			// second assignment wins.
			if (grid.Columns.Count > 0) {
				grid.Columns[0].Position = GridPosition.First;
				grid.Columns[grid.Columns.Count - 1].Position = GridPosition.Last;
			}
		}

		/// <summary>
		/// Bounding box of the outer contours in the grid's local frame, shrunk by the borders of
		/// the first entry of the inherited contours. An outline spanning 0..5 by 0..4 with left
		/// border 0.1 and all other borders 0 gives min (0.1, 0) and max (5, 4). Each call returns
		/// a new box, so callers can move min.y as a cursor.
		/// </summary>
		private BBox2 _getModifiedBBox(BaseGridElement grid) {
			var modifiedContours = new Poly3List();
			foreach (Poly3Ex pt in grid.Contours)
				modifiedContours.Add(new Poly3(pt[0]));
			modifiedContours.Transform(grid.Transformation.InverseMatrix);
			double minX = double.MaxValue;
			double minY = double.MaxValue;
			double maxX = double.MinValue;
			double maxY = double.MinValue;
			foreach (Poly3 cont in modifiedContours) {
				var bottom = cont.GetPointMin(AxisType.Oy).y;
				if (minY > bottom)
					minY = bottom;

				var left = cont.GetPointMin(AxisType.Ox).x;
				if (minX > left)
					minX = left;

				var top = cont.GetPointMax(AxisType.Oy).y;
				if (maxY < top)
					maxY = top;

				var right = cont.GetPointMax(AxisType.Ox).x;
				if (maxX < right)
					maxX = right;
			}
			minX += contours[0].LeftBorder;
			maxX -= contours[0].RightBorder;
			minY += contours[0].LowerBorder;
			maxY -= contours[0].UpperBorder;

			return new BBox2(minX, minY, maxX, maxY);
		}

		/// <summary>
		/// Fetches the application-wide property list for row elements of subtype 0 and adds
		/// default row properties to that shared list when none are present.
		/// </summary>
		protected virtual BasePropertiesCollList CreateRowPropsList() {
			var list = Application.BaseProps.FindBasePropertiesList(typeof(BaseGridRowElement), 0);

			var fillProps = list.GetTypedObject(typeof(BaseGridRowElementProperties)) as BaseGridRowElementProperties; ;
			if (fillProps == null) {
				fillProps = new BaseGridRowElementProperties();
				list.Add(fillProps);
			}

			return list;
		}
		/// <summary>
		/// Creates an Active field; the gap arrays are passed as this object's own array
		/// references.
		/// </summary>
		protected virtual GridField AddField(double width, double height, Vector3 fieldCenter, int indexX, int indexY) {
			var gf = new GridField(width, height, fieldCenter, elementDistanceX, elementDistanceY, indexX, indexY);
			gf.State = FieldState.Active;



			return gf;
		}

		protected virtual BasePropertiesCollList CreateColumnPropsList() {
			var list = Application.BaseProps.FindBasePropertiesList(typeof(BaseGridColumnElement), 0);

			var fillProps = list.GetTypedObject(typeof(BaseGridColumnElementProperties)) as BaseGridColumnElementProperties; ;
			if (fillProps == null) {
				fillProps = new BaseGridColumnElementProperties();
				list.Add(fillProps);
			}

			return list;
		}
		/// <summary>
		/// Assigns the third material when at least three exist, records the width and appends the
		/// column to Columns. It inserts the column into the document and the child list only when
		/// the grid has a foil.
		/// </summary>
		protected virtual BaseGridColumnElement AddColumnElement(BasePropertiesCollList columnPropsList, BaseGridElement grid, int index, double width) {
			BaseGridColumnElement col = CreateColumnElement(columnPropsList, index, width, grid);
			if (Materials.Count > 2)
				col.AddMaterial(Materials[2], 1, true);
			col.Props.RealWidth = width;
			grid.Columns.Add(col);
			if (grid.Foil != null) {
				grid.AddChildElement(col, false);
				col.Document.Insert(col, grid.Foil, UndoMode.WithoutUndo);
			}
			return col;
		}

		/// <summary>
		/// Overridable factory; the column data uses Horizontal orientation.
		/// </summary>
		protected virtual BaseGridColumnElement CreateColumnElement(BasePropertiesCollList columnPropsList, int index, double width, BaseGridElement grid) {
			var col = new GridColumnBase(GridOrientation.Horizontal, grid, index, width);
			return new BaseGridColumnElement(grid.Document, columnPropsList, GridOrientation.Horizontal, col);
		}

		/// <summary>
		/// Reads Materials[1] without a count check, so at least two materials must exist, as
		/// CreateDefaultMaterials provides when its first two lookups succeed.
		/// </summary>
		private BaseGridRowElement _addRowElement(BasePropertiesCollList rowPropsList, BaseGridElement grid, int index, double height, bool addField = false) {
			BaseGridRowElement row = CreateRowElement(rowPropsList, index, height, grid);
			row.AddMaterial(Materials[1], 1, true);
			row.Props.RealHeight = height;
			grid.Rows.Add(row);
			if (grid.Foil != null) {
				row.Document.Insert(row, grid.Foil, UndoMode.WithoutUndo);
				grid.AddChildElement(row, false);
			}

			return row;
		}

		/// <summary>
		/// Overridable factory; the row data is built with orientation Both while the element is
		/// Vertical.
		/// </summary>
		protected virtual BaseGridRowElement CreateRowElement(BasePropertiesCollList rowPropsList, int index, double height, BaseGridElement grid) {
			var row = new GridRowBase(GridOrientation.Both, grid, index, height);
			return new BaseGridRowElement(grid.Document, rowPropsList, GridOrientation.Vertical, row);
		}

		/// <summary>
		/// Loads the grid settings from the configuration category, returning false when there is
		/// none, then defers to the base. The fallbacks differ from the field initializers:
		/// elementHeight is 1.0 instead of 2, and the colour is Blue instead of SteelBlue. The key
		/// useHorizontalProfile matches WriteDefaults and must stay in step with it.
		/// </summary>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
			var config = eventArgs.ConfigCategory;
			if (config == null)
				return false;
			elementDistanceX = config.GetValue("elementDistanceX", new double[2] { 0, elementMinimalGap });
			elementDistanceY = config.GetValue("elementDistanceY", new double[2] { 0, elementMinimalGap });
			cellColor = config.GetValue("cellColor", Color.Blue);
			elementLineProps.ReadDefaults(eventArgs);
			elementFillProps.ReadDefaults(eventArgs);
			elementHeight = config.GetValue("elementHeight", 1.0);
			elementWidth = config.GetValue("elementWidth", 1.0);
			elementDepth = config.GetValue("elementDepth", .1);
			averageGridX = config.GetValue("averageGridX", false);
			averageGridY = config.GetValue("averageGridY", false);
			alignmentX = config.GetValue("alignmentX", GridAlignment.Center);
			alignmentY = config.GetValue("alignmentY", GridAlignment.Left);
			elementAlignmentX = config.GetValue("elementAlignmentX", GridAlignment.Left);
			elementAlignmentY = config.GetValue("elementAlignmentY", GridAlignment.Top);
			profileFileH = config.GetValue("profileFileH", string.Empty);
			profileFileV = config.GetValue("profileFileV", string.Empty); 
			useHorizontalProfiles = config.GetValue("useHorizontalProfile", true);
			useVerticalProfiles = config.GetValue("useVerticalProfiles", true);
			texture = config.GetValue("texture", string.Empty);
			ignoreOpenings = config.GetValue("ignoreOpenings", false);

			return base.ReadDefaults(eventArgs);
		}

		/// <summary>
		/// Writes the keys ReadDefaults reads. The base call runs first and its result is ignored;
		/// false is returned only when no category exists.
		/// </summary>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
			base.WriteDefaults(eventArgs);
			var config = eventArgs.ConfigCategory;
			if (config == null)
				return false;
			config.SetValue("elementDistanceX", elementDistanceX);
			config.SetValue("elementDistanceY", elementDistanceY);
			config.SetValue("cellColor", cellColor);
			elementLineProps.WriteDefaults(eventArgs);
			elementFillProps.WriteDefaults(eventArgs);
			config.SetValue("elementHeight", elementHeight);
			config.SetValue("elementWidth", elementWidth);
			config.SetValue("elementDepth", elementDepth);
			config.SetValue("averageGridX", averageGridX);
			config.SetValue("averageGridY", averageGridY);
			config.SetValue("alignmentX", alignmentX);
			config.SetValue("alignmentY", alignmentY);
			config.SetValue("elementAlignmentX", elementAlignmentX);
			config.SetValue("elementAlignmentY", elementAlignmentY);
			config.SetValue("profileFileH", profileFileH);
			config.SetValue("profileFileV", profileFileV);
			config.SetValue("useHorizontalProfile", useHorizontalProfiles);
			config.SetValue("useVerticalProfiles", useVerticalProfiles);
			config.SetValue("texture", texture);
			config.SetValue("ignoreOpenings", ignoreOpenings);
			return true;
		}

		/// <summary>
		/// Re-clips all current fields like DispatchChangedGridField, but without refreshing the
		/// grid's openings first.
		/// </summary>
		public void UpdateFieldPolys() {
			var grid = Parent as BaseGridElement;
			if (grid == null)
				return;
			grid.Document.ViewManRemove(grid, false);
			grid.ConstructSolidGeometry();
			var contourList = _getModifiedContours(grid);
			foreach (BaseGridRowElement row in grid.Rows) {
				foreach (BaseGridField field in row.Fields.GridFields) {
					_dispatchGridFieldInternal((GridField)field, contourList);
				}
			}

			grid.CreateVisualizationObject();
			grid.Document.ViewManInsert(grid, false);

		}

		/// <summary>
		/// Rebuilds with reset exactly when SetUpdateState found a change in element size.
		/// </summary>
		public virtual void BuildCrossGrid() {
			BuildCrossGrid(rebuildElements);
		}

		/// <summary>
		/// Builds or refits the whole grid to the parent's outline. It derives column and row
		/// counts and sizes from the local bounding box and trims surplus rows and columns. It then
		/// creates or updates the row elements and their fields and clips each field. Last it
		/// rebuilds columns, border lines and solids. With resetElements every existing row's
		/// fields are recreated; without it, fields are moved and resized in place.
		/// </summary>
		public virtual void BuildCrossGrid(bool resetElements = true) {
			var grid = Parent as BaseGridElement;
			if (grid != null) {
				grid.ConstructSolidGeometry();
				double columnWidth;
				double rowHeight;
				double width;
				double leftRightGap;
				double bottomTopGap;
				double topBottomGap;
				double height;
				int numColumns;
				int numRows;
				// Total gap per element in each direction; with the defaults it is 0 + 0.02.
				double elementGapX = elementDistanceX[0] + elementDistanceX[1];
				double elementGapY = elementDistanceY[0] + elementDistanceY[1];

				BBox2 bBox = _getModifiedBBox(grid);

				// Average mode spreads the width evenly. Width 5, elementWidth 1 and gap 0.02 give
				// ceil(5 / 1.02) = 5 columns of 1.0, and the first and last columns take the same
				// width.
				if (averageGridX) {
					numColumns = (int)Math.Ceiling(bBox.Width / (elementWidth + elementGapX));
					columnWidth = bBox.Width / numColumns;
					leftRightGap = columnWidth;
					width = columnWidth;
				}
				else {
					columnWidth = elementWidth + elementGapX;
					double half = bBox.Width / 2;
					// Centre mode keeps an even number of full columns around the middle plus a
					// partial column at each side. Width 5 with pitch 1.02 gives floor(2.5 / 1.02)
					// * 2 = 4 full columns and side parts of (5 - 4.08) / 2 + 0.01 = 0.47, so 6
					// columns.
					if (alignmentX == GridAlignment.Center) {
						// An outline narrower than one pitch gets a single column.
						if (columnWidth >= bBox.Width + 0.00001) {
							numColumns = 1;
							leftRightGap = bBox.Width;
							width = 0;
						}
						else if ((2 * columnWidth) >= bBox.Width + 0.00001) {
							numColumns = 3;
							leftRightGap = (bBox.Width - columnWidth) / 2;
							width = leftRightGap;
							leftRightGap = (bBox.Width - columnWidth) / 2;
							width = leftRightGap;
						}
						else {
							numColumns = (int)Math.Floor(half / columnWidth) * 2;
							leftRightGap = numColumns == 0 ? bBox.Width : (bBox.Width - numColumns * columnWidth) / 2;
							leftRightGap += elementGapX / 2;
							width = leftRightGap;
							numColumns += numColumns == 0 ? 1 : 2;
						}
					}
					else {
						// The other alignments start from the number of whole pitches, with delta
						// as the leftover width. For Left, width 5 and pitch 1.02 give 4 whole
						// pitches and a first column of 5 - 4.08 = 0.92, with a full pitch as the
						// last column. Since 0.92 exceeds the gap plus 0.005, one more column is
						// added, so 0.92 + 4 * 1.02 = 5.
						numColumns = (int)Math.Floor(bBox.Width / columnWidth);
						double delta = bBox.Width - (ElementWidth + elementGapX) * numColumns;
						if (alignmentX == GridAlignment.Left) {
							leftRightGap = columnWidth;
							width = (bBox.Width - numColumns * columnWidth > 1e-5) ? (bBox.Width - numColumns * columnWidth) : columnWidth;
							// A leftover narrower than the trailing gap drops one column.
							if (width < elementDistanceX[1])
								numColumns--;
						}
						else if (alignmentX == GridAlignment.Right) {
							width = columnWidth;
							leftRightGap = bBox.Width - numColumns * columnWidth;
						}
						else
						{
							leftRightGap = (bBox.Width - numColumns * columnWidth) / 2;
							width = leftRightGap;
							numColumns++;
						}
						if (delta > elementGapX + .005)
							numColumns++;
					}
				}

				// Average mode: ceil(height / pitch) rows of equal height.
				if (averageGridY) {
					numRows = (int)Math.Ceiling(bBox.Height / (ElementHeight + elementGapY));
					rowHeight = bBox.Height / numRows;
					topBottomGap = rowHeight;
					height = rowHeight;
				}
				else {
					rowHeight = elementHeight + elementGapY;
					// A height that is an exact multiple of the pitch loses one whole row, so the
					// partial row added below gets a full pitch instead of zero. Height 4.04 with
					// pitch 2.02 gives 1 row here, and with Bottom the top row is 2.02.
					numRows = (int)Math.Floor(bBox.Height / rowHeight);
					if (Math.Abs(numRows - bBox.Height / (ElementHeight + elementGapY)) < 1e-8)
						numRows--;

					// Bottom keeps full rows from the bottom and puts the remainder in the last
					// row. Top puts the remainder in row 0, the lowest row. Otherwise the
					// remainder is halved and two extra rows hold the halves. For Bottom, height 5
					// and pitch 2.02 give rows 2.02, 2.02 and 0.96.
					if (alignmentY == GridAlignment.Bottom) {
						height = rowHeight;
						topBottomGap = bBox.Height - numRows * rowHeight;
					}
					else if (alignmentY == GridAlignment.Top) {
						topBottomGap = rowHeight;
						height = bBox.Height - numRows * rowHeight;
					}
					else //Middle
					{
						height = (bBox.Height - numRows * rowHeight) / 2;
						topBottomGap = height;
						numRows++;
					}
					numRows++;
				}

				// universal first contours with removed openings from grid element
				var contourListM = _getModifiedContours(grid);


				var baseCont = new Poly2(contourListM[0][0], AxisType.Oz);
				var baseHoles = new Poly3(baseCont);
				foreach (Vector3 pt in baseHoles.Points)
					pt.z += 0.03;
				baseHoles.Winding = WindingRule.CW;

				BasePropertiesCollList rowCollList = CreateRowPropsList();

				// top is the running lower edge of the next row, starting at the box minimum.
				double top = bBox.min.y;
				// Surplus rows and columns are removed from the document before they are cut from
				// the lists.
				if (grid.Rows.Count > numRows) {
					for (int i = numRows; i < grid.Rows.Count; i++) {
						grid.Document.Remove(grid.Rows[i], UndoMode.WithoutUndo, true);
					}
					grid.Rows.RemoveRange(numRows, grid.Rows.Count - numRows);
				}
				if (grid.Columns.Count > numColumns) {
					for (int i = numColumns; i < grid.Columns.Count; i++) {
						grid.Document.Remove(grid.Columns[i], UndoMode.WithoutUndo, true);
					}
					grid.Columns.RemoveRange(numColumns, grid.Columns.Count - numColumns);
				}
				// create rows & columns
				for (int row = 0 ; row < numRows ; row++) {
					// Row 0 takes height, the last row takes topBottomGap and the others a full
					// pitch.
					var rowEl = row == 0 ? height :
						row == numRows - 1 ? topBottomGap :
						rowHeight;

					BaseGridRowElement currentRow;
					if (grid.Rows.Count <= row) {
						//  add new row 
						currentRow = _addRowElement(rowCollList, grid, row, rowEl);
					}
					else {
						currentRow = grid.Rows[row];
						// remove grid fields
						if (resetElements) {
							// Clearing the list makes every column of this row get a new field
							// below.
							currentRow.Fields.GridFields.Clear();
							currentRow.Props.MaterialId = 0;
						}

						UpdateRowElement(currentRow);
					}
					currentRow.Transformation.CopyValuesFrom(grid.Transformation);
					currentRow.Props.RealHeight = rowEl;
					currentRow.Props.Height = ElementHeightTotal;
					currentRow.Props.Width = bBox.Width;
					// The top row has no upper border; the others keep the trailing gap.
					currentRow.Props.Borders[1] = row == numRows - 1 ? 0 : elementDistanceY[1];
					var left = bBox.min.x;
					// bBox.min.y becomes this row's centre, and top moves to its upper edge.
					bBox.min.y = top + currentRow.Props.RealHeight / 2;
					top += currentRow.Props.RealHeight;
					var center = new Vector3(bBox.min.x, bBox.min.y, .02);
					for (int column = 0 ; column < numColumns ; column++) {
						// remove columns which are not necessary after updates
						if (currentRow.Fields.GridFields.Count > numColumns) {
							currentRow.Fields.GridFields.RemoveRange(numColumns, (currentRow.Fields.GridFields.Count - numColumns));
						}
						// Column 0 takes width. The last column takes leftRightGap when that
						// exceeds the gap plus 0.005, and a full pitch otherwise.
						var colWidth2 = column == 0 ? width :
							(column == numColumns - 1) && (leftRightGap > elementGapX + .005) ? leftRightGap
							: columnWidth;
						center.x = left + colWidth2 / 2;
						left += colWidth2;
						GridField field;
						var addField = false;

						// Füge Field neu hinzu
						if (resetElements || column >= currentRow.Fields.GridFields.Count) {
							addField = true;
							field = AddField(colWidth2, currentRow.Props.RealHeight, center, row, column);
							field.GrossWidth = ElementWidthTotal;
							field.GrossHeight = ElementHeightTotal;
							//Setze neue Spaltenborder
							if (grid.Columns.Count > column)
								grid.Columns[column].Props.Borders = ElementDistanceX;
						}
						// Details der Zelle werden überschrieben	
						else
						{
							field = currentRow.Fields.GridFields[column] as GridField;
							field.Center.CopyValuesFrom(center);

							// Existing fields are recentred and resized with this row's borders
							// and their column's borders, so Columns must already hold this index.
							field.UpdateFieldPoly(colWidth2, currentRow.Props.RealHeight, currentRow.Props.Borders, grid.Columns[column].Props.Borders);
							field.SetIndices(row, column);
						}

						// Clipping runs before a new field is added to the row.
						_dispatchGridFieldInternal(field, contourListM);
						if (addField) {
							currentRow.Fields.GridFields.Add(field);
							field.MaterialId = 0;
						}

					}
				}
				if (grid.Count > 0) {
					grid.Rows[0].Position = GridPosition.First;
					grid.Rows[grid.Count - 1].Position = GridPosition.Last;
				}
			}

			if (grid == null)
				return;

			// Columns are rebuilt from the finished rows with their heights summed. Border lines
			// and solids follow, since they read the column and row field lists.
			_disaptchGridColsAndRows(grid, true);
			foreach (BaseGridColumnElement column in grid.Columns) {
				if (grid.Foil != null)
					grid.AddChildElement(column, false);
			}

			BuildBorderLines(grid);
			foreach (BaseGridRowElement row in grid.Rows)
				row.ConstructSolidGeometry();

			foreach (BaseGridColumnElement column in grid.Columns)
				column.ConstructSolidGeometry();

			// Clears the flag that SetUpdateState set, so the next parameterless call keeps the
			// existing fields.
			rebuildElements = false;
			grid.Update();
		}
		/// <summary>
		/// Hook for subclasses, called for each reused row before its sizes are set.
		/// </summary>
		protected virtual void UpdateRowElement(BaseGridRowElement row) {

		}

		/// <summary>
		/// Hook called by _disaptchGridColsAndRows for existing columns when updateField is set.
		/// </summary>
		protected virtual void UpdateColumnElement(BaseGridColumnElement column) {
		}

		/// <summary>
		/// Each row gets two border lines along its lower and upper edges, running from the left
		/// edge of its first field to the right edge of its last. Each column gets two along its
		/// left and right edges, from its first field to its last. Each list then computes its
		/// field borders. Every non-null row and column must hold at least one field.
		/// </summary>
		public void BuildBorderLines(BaseGridElement grid) {
			for (int row = 0 ; row < grid.Rows.Count ; row++) {
				if (grid.Rows[row] != null) {
					GridRowBase r = grid.Rows[row].Fields;
					GridField first = r.GridFields[0] as GridField;
					GridField last = r.GridFields[r.GridFields.Count - 1] as GridField;

					{
						r.BorderLines[0] = new Line3(new Vector3(first.Center.x - first.Width / 2, first.Center.y - first.Height / 2, first.Center.z),
							new Vector3(last.Center.x + last.Width / 2, last.Center.y - last.Height / 2, first.Center.z));
						r.BorderLines[1] = new Line3(new Vector3(first.Center.x - first.Width / 2, first.Center.y + first.Height / 2, first.Center.z),
							new Vector3(last.Center.x + last.Width / 2, last.Center.y + last.Height / 2, first.Center.z));
					}
					r.CalculateFieldBorders();
				}
			}
			for (int col = 0 ; col < grid.Columns.Count ; col++) {
				if (grid.Columns[col] != null) {
					GridColumnBase c = grid.Columns[col].Column;
					GridField first = c.GridFields[0] as GridField;
					GridField last = c.GridFields[c.GridFields.Count - 1] as GridField;

					{
						c.BorderLines[0] = new Line3(new Vector3(first.Center.x - first.Width / 2, first.Center.y - first.Height / 2, first.Center.z),
							new Vector3(last.Center.x - last.Width / 2, last.Center.y + last.Height / 2, first.Center.z));
						c.BorderLines[1] = new Line3(new Vector3(first.Center.x + first.Width / 2, first.Center.y - first.Height / 2, first.Center.z),
							new Vector3(last.Center.x + last.Width / 2, last.Center.y + last.Height / 2, first.Center.z));
					}
					c.CalculateFieldBorders();
				}
			}
		}

		/// <summary>
		/// Sets each row to newHeight from the bottom until the local box height is used up. The
		/// last fitting row takes the remainder, and rows beyond it are removed through
		/// grid.RemoveAt. It returns the height still uncovered, which is 0 when the rows sufficed.
		/// A box 5 high with newHeight 2 gives rows 2, 2 and 1, removes any fourth row and returns
		/// 0. elementHeight becomes newHeight minus both gaps.
		/// </summary>
		public double ResizeAllRows(double newHeight, BaseGridElement grid) {

			var bbox = _getModifiedBBox(grid);
			elementHeight = newHeight - elementDistanceY[0] - elementDistanceY[1];

			var difF = bbox.Height;

			for (int i = 0; i < grid.Rows.Count; i++) {
				if (difF <= 0) {
					grid.RemoveAt(i--);
					continue;
				}
				var row = grid.Rows[i];

				double temp;
				if (difF >= newHeight) {
					difF -= newHeight;
					temp = newHeight;
				}
				else {
					temp = difF;
					difF = 0;
				}
				row.Props.Height = temp;
				grid[i].Height = row.Props.Height;
				if (difF > 0) {
					row.Props.RealHeight = newHeight;
				}
				else {
					row.Props.RealHeight = temp;
				}
			}

			return difF;
		}

		/// <summary>
		/// Column counterpart of ResizeAllRows over the box width. Each column and its fields in
		/// every row take newWidth until the width runs out. The column that takes the remainder is
		/// the last one kept, and all later columns and fields are deleted. Width 5 with newWidth 2
		/// gives 2, 2 and 1. It returns the uncovered width, 0 when the columns sufficed, and needs
		/// at least one row.
		/// </summary>
		private double _resizeAllColumns(double newWidth, BaseGridElement grid) {
			if (grid.Rows.Count == 0)
				return 0;
			var difF = _getModifiedBBox(grid).Width;
			BaseGridRowElement row = grid.Rows[0];
			for (var column = 0 ; column < row.Fields.GridFields.Count ; column++) {
				foreach (BaseGridRowElement r in grid.Rows) {
					r.Fields.GridFields[column].Width = difF >= newWidth ? newWidth : difF;
				}
				grid.Columns[column].Props.Width = newWidth;
				grid.Columns[column].Column.Width = newWidth;
				if (difF >= newWidth) {
					grid.Columns[column].Props.RealWidth = newWidth;
				}
				else {
					grid.Columns[column].Props.RealWidth = difF;
					difF = 0;
				}
				if (Math.Abs(difF) < 1e-5) {
					while (grid.Columns.Count > column + 1) {
						int lastIndex = grid.Columns.Count - 1;
						if (grid.Columns[lastIndex] != null) {
							grid.Columns[lastIndex].Delete(false);
							grid.Columns[lastIndex].DisposeVisualizationObject(true);
							grid.Document.Remove(grid.Columns[lastIndex], UndoMode.WithoutUndo);
							grid.RemoveChildElement(grid.Columns[lastIndex], false);
						}
						grid.Columns.RemoveAt(grid.Columns.Count - 1);
					}

					foreach (BaseGridRowElement r in grid.Rows) {
						while (r.Fields.GridFields.Count > column + 1) {
							r.Fields.GridFields.Remove(r.Fields.GridFields.Last());

						}
					}
					break;
				}
				if (difF >= newWidth)
					difF -= newWidth;
			}
			elementWidth = newWidth - (elementDistanceX[0] + elementDistanceX[1]);
			return difF;
		}

		/// <summary>
		/// Applies a size change of one row or column to the existing layout, then rebuilds and
		/// updates the grid. An index of -1 skips that direction. Nothing is resized when
		/// difference is within 1e-5, unless ResizeAll is requested. The rest of the outline height
		/// or width stays covered by shrinking, removing or appending rows and fields.
		/// </summary>
		public void ReDimCrossGrid(int changedRowIndex, int changedColumnIndex, GridResizeOptions resizeOptions, double difference) {
			var grid = Parent as BaseGridElement;
			if (grid != null) {
				if (Math.Abs(difference) > 1e-5 || resizeOptions == GridResizeOptions.ResizeAll) {
					if (changedRowIndex > -1) {
						BaseGridRowElement prlem = grid.Rows[changedRowIndex];
						double tempDif = difference;
						if (resizeOptions == GridResizeOptions.ResizeAll)
							tempDif = -ResizeAllRows(prlem.Props.Height, grid);
						else {
							double sum = 0;
							for (int i = changedRowIndex; i < grid.Rows.Count; i++) {
								BaseGridRowElement r = grid.Rows[i];
								sum += r.Props.RealHeight;
							}
							// For a row that is not the last, its real height is capped by the
							// total real height from this row upward.
							if (changedRowIndex < grid.Count - 1) {
								prlem.Props.RealHeight = prlem.Props.Height <= sum ? prlem.Props.Height : sum;
								grid[changedRowIndex].Height = prlem.Props.Height;
							}
							else {
								if (tempDif < 0)
									prlem.Props.RealHeight += tempDif;
								grid[changedRowIndex].Height = prlem.Props.RealHeight;
							}
							// Growth of an inner row is taken from the end of the list. Whole last
							// rows are removed while they fit into the excess, then the last
							// remaining row is shortened. With an excess of 1.5 and a last row of
							// 1, that row is removed and 0.5 is cut from the next one.
							if (tempDif > 0) {
								if (changedRowIndex < grid.Count - 1) {

									var rownheigt = 0.0;
									for (int i = changedRowIndex; i < grid.Count; i++) {
										rownheigt += grid[i].Height;
									}

									rownheigt = 0.0;
									for (int i = changedRowIndex; i < grid.Count; i++) {
										rownheigt += grid.Rows[i].Props.RealHeight;
									}
									prlem.Props.RealHeight = prlem.Props.Height <= rownheigt ? prlem.Props.Height : rownheigt;
									while (tempDif > 1e-5) {
										if (grid.Rows[grid.Count - 1].Props.RealHeight <= tempDif + 1e-5) {
											tempDif -= grid.Rows[grid.Count - 1].Props.RealHeight;
											grid.RemoveAt(grid.Count - 1);
										}
										else {
											grid.Rows[grid.Count - 1].Props.RealHeight -= tempDif;
											tempDif = 0;
										}
									}
								}
								else tempDif = 0;
							}
							else {
								// While the last row is partial, a shrink lets its real height
								// grow back toward its nominal Height. Only the part beyond that
								// slack stays in tempDif for new rows.
								if (changedRowIndex < grid.Count - 1 && grid.Rows[grid.Rows.Count - 1].Props.Height > grid.Rows[grid.Rows.Count - 1].Props.RealHeight) {
									var eps = grid.Rows[grid.Rows.Count - 1].Props.Height - grid.Rows[grid.Rows.Count - 1].Props.RealHeight;
									if ((tempDif + eps + 1e-5) > 0) {
										grid.Rows[grid.Rows.Count - 1].Props.RealHeight -= tempDif;
										tempDif = 0;
									}
									else {
										grid.Rows[grid.Rows.Count - 1].Props.RealHeight = grid.Rows[grid.Rows.Count - 1].Props.Height;
										tempDif += eps;
									}
									grid[grid.Rows.Count - 1].Height = grid.Rows[grid.Rows.Count - 1].Props.RealHeight;
								}
							}
						}
						BasePropertiesCollList rowCollList = null;
						// Appends rows while uncovered height remains, each at most elementHeight
						// plus both gaps, and a remainder equal to the gap sum ends the loop. With
						// tempDif -3, elementHeight 1.98 and gaps 0.02, rows of 2.0 and 1.02 are
						// added, leaving 0.02, which stops it.
						while (Math.Abs(tempDif) - 1e-5 > 0) {
							if (Math.Abs(tempDif - (elementDistanceY[0] + elementDistanceY[1])) < 1e-5) {
								break;
							}
							if (rowCollList == null)
								rowCollList = CreateRowPropsList();
							double delta = -tempDif > elementHeight ? elementHeight : -tempDif;
							delta += elementDistanceY[0] + elementDistanceY[1];

							tempDif += delta;
							_addColumnsForOneRow(grid, rowCollList, delta);
							grid.Rows[grid.Rows.Count - 1].Props.Borders[1] = elementDistanceY[1];
						}
					}
					if (changedColumnIndex > -1) {
						var col = grid.Columns[changedColumnIndex];
						double tempDif;
						// ResizeAll fills the leftover width in every row with fields of at most
						// ElementWidthTotal, appended after the last field. A leftover of 2.5 with
						// pitch 1.02 gives fields of 1.02, 1.02 and 0.46. No column elements are
						// created here.
						if (resizeOptions == GridResizeOptions.ResizeAll) {
							tempDif = _resizeAllColumns(col.Props.Width, grid);
							for (int i = 0; i < grid.Count; i++) {
								var tempDif2 = tempDif;
								var ros = grid.Rows[i];
								while (tempDif2 > 1e-5) {
									var lastGridElememt = ros.Fields.GridFields[ros.Fields.GridFields.Count - 1] as GridField;
									double offset = tempDif2 <= ElementWidthTotal ? tempDif2 / 2 : ElementWidthTotal / 2;
									var center = new Vector3(lastGridElememt.Center);
									center.x += lastGridElememt.Width / 2 + offset;
									var gf = AddField(tempDif2 <= ElementWidthTotal ? tempDif2 : ElementWidthTotal, ros.Props.Height, center, ros.Fields.Index, ros.Fields.GridFields.Count);
									ros.Fields.GridFields.Add(gf);
									gf.GrossWidth = grid.Props.ElementWidth;
									var tempDif3 = tempDif2 > ElementWidthTotal ? ElementWidthTotal : tempDif2;
									tempDif2 -= tempDif3;
								}
							}
						}
						else {
							// trueDistanceX is the change between nominal and real width; inner
							// columns adopt the nominal width as their real width.
							col.Column.Width = col.Props.Width;
							double trueDistanceX = col.Props.Width - col.Props.RealWidth;
							if (changedColumnIndex < grid.Columns.Count - 1) {
								col.Props.RealWidth = col.Props.Width;
							}
							else if (trueDistanceX < 0) {
								if (col.Props.Width >= col.Props.RealWidth) {
									trueDistanceX = 0;
								}
								else {
									trueDistanceX = col.Props.Width - col.Props.RealWidth;
									col.Props.RealWidth = col.Props.Width;
								}

							}
							// When an inner column shrinks, its field narrows in every row. The
							// freed width first widens the last field up to its GrossWidth, and
							// the rest becomes new fields at the end of the row. The last column
							// element's widths change only while row 0 is handled.
							if (trueDistanceX < 0) {
								if (changedColumnIndex < grid.Columns.Count - 1) {

									for (int i = 0; i < grid.Count; i++) {
										tempDif = -trueDistanceX;
										var ros = grid.Rows[i];
										ros.Fields.GridFields[changedColumnIndex].Width += trueDistanceX;
										var lastGridField = ros.Fields.GridFields[ros.Fields.GridFields.Count - 1] as GridField;
										var lastColElement = grid.Columns[grid.Columns.Count - 1];
										if (lastGridField.GrossWidth > lastGridField.Width) {

											var dX = lastGridField.GrossWidth - lastGridField.Width;
											if (dX >= tempDif) {
												if (i == 0)
													lastColElement.Props.RealWidth += tempDif;
												tempDif = 0;
											}
											else {
												if (i == 0) {
													lastColElement.Props.RealWidth = lastGridField.GrossWidth;
													lastColElement.Props.Width = lastGridField.GrossWidth;
												}
												tempDif -= dX;
											}
										}
										// The last field is widened to the column's real width and
										// shifted by half the growth, so its left edge stays put.
										lastGridField.Center.Translate((lastColElement.Props.RealWidth - lastGridField.Width) / 2, 0, 0);
										lastGridField.Width = lastColElement.Props.RealWidth;
										while (tempDif > 1e-5) {
											var offset = tempDif <= ElementWidthTotal ? tempDif / 2 : ElementWidthTotal / 2;
											var center = new Vector3(lastGridField.Center);
											center.x += lastGridField.Width / 2 + offset;
											var gf = AddField(tempDif <= ElementWidthTotal ? tempDif : ElementWidthTotal, ros.Props.Height, center, ros.Fields.Index, ros.Fields.GridFields.Count);
											ros.Fields.GridFields.Add(gf);
											gf.GrossWidth = grid.Props.ElementWidth;
											var tempDif3 = tempDif > ElementWidthTotal ? ElementWidthTotal : tempDif;
											tempDif -= tempDif3;

										}
									}
								}
								else
								{
									// When the last column shrinks, its field narrows while
									// keeping its left edge, and a new field of the freed width is
									// appended right after it.
									for (int i = 0; i < grid.Count; i++) {
										var ros = grid.Rows[i];
										var lastGridField = ros.Fields.GridFields[changedColumnIndex] as GridField;
										lastGridField.Center.Translate(trueDistanceX / 2, 0, 0);
										lastGridField.Width += trueDistanceX;
										var center = new Vector3(lastGridField.Center);
										center.x += lastGridField.Width / 2 - trueDistanceX / 2;
										var gf = AddField(-trueDistanceX, ros.Props.Height, center, ros.Fields.Index, ros.Fields.GridFields.Count);
										ros.Fields.GridFields.Add(gf);
									}
								}
							}
							else if (changedColumnIndex < grid.Columns.Count - 1) {
								for (int i = 0; i < grid.Count; i++) {
									tempDif = trueDistanceX;
									var tempCostumWidth = grid.Columns[changedColumnIndex].Props.Width;


									if (grid.Rows[i].Fields.GridFields[changedColumnIndex] is GridField lastGridField) {
										lastGridField.Width = tempCostumWidth;
										lastGridField.GrossWidth = tempCostumWidth;
										lastGridField.Center.Translate(tempDif, 0, 0);
										while (tempDif > 0) {
											if (grid.Rows[i].Fields.GridFields[grid.Rows[i].Fields.GridFields.Count - 1] is GridField lastElementRowField) {
												tempDif -= lastElementRowField.Width;
												if (tempDif > 1e-5)
													grid.Rows[i].Fields.GridFields.RemoveAt(grid.Rows[i].Fields.GridFields.Count - 1);
												else {
													grid.Columns[grid.Columns.Count - 1].Props.RealWidth = -tempDif;
													lastElementRowField.Center.Translate((grid.Columns[grid.Columns.Count - 1].Props.RealWidth - lastElementRowField.Width) / 2, 0, 0);
													lastElementRowField.Width = -tempDif;
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
			// Rebuild and Update run on every call that has a grid, including calls that changed
			// nothing.
			if (grid != null) {
				grid.Rebuild(true);
				grid.Update();
			}
		}

		/// <summary>
		/// Appends one row of the given real height after the current last row. Its fields copy the
		/// previous row's widths, with centres moved by half of both row heights. At least one row
		/// must exist beforehand, since the row before the new one is read. Fields are created with
		/// the nominal row height and then set to the real height.
		/// </summary>
		private void _addColumnsForOneRow(BaseGridElement grid, BasePropertiesCollList rowCollList, double height) {
			BaseGridRowElement row = _addRowElement(rowCollList, grid, grid.Count, height);

			row.Props.RealHeight = height;
			row.Props.Height = ElementHeightTotal;
			GridRowBase lastRow = grid[grid.Count - 2];

			Vector3 lastGfCenter = new Vector3(lastRow.GridFields[0].Center);
			lastGfCenter.y += height / 2 + lastRow.Height / 2;
			var left = lastGfCenter.x;
			for (int i = 0; i < grid.Columns.Count; i++) {
				var width = lastRow.GridFields[i].Width;
				lastGfCenter.x = left + width / 2;
				left += width;

				var lastColElement = AddField(width, row.Props.Height, lastGfCenter, row.Fields.Index, i);

				lastColElement.Height = height;
				row.Fields.GridFields.Add(lastColElement);
			}
		}

		/// <summary>
		/// Re-lays out the current fields in place and redraws the border lines. It can rebuild the
		/// column lists first, without summing heights.
		/// </summary>
		public void UpdateGridLayout(bool rebuildColumns) {
			var grid = Parent as BaseGridElement;
			if (grid == null)
				return;
			if (rebuildColumns)
				_disaptchGridColsAndRows(grid, false);
			_dispatchGridFieldABase();
			BuildBorderLines(grid);
		}

		/// <summary>
		/// Cuts the image file named by texture into one bitmap per field. The scale is whole
		/// pixels per unit: image size divided by the widest row and by the tallest column, both
		/// measured without gaps, taking the smaller result. Each field's bitmap is copied from the
		/// image at the summed net sizes of the fields before it in its row and column. A 1000 by
		/// 800 pixel image over a 5 by 4 net grid gives 200 pixels per unit, so a field 0.98 net
		/// wide is 196 pixels.
		/// </summary>
		public void BuildPictureFacade() {
			var grid = Parent as BaseGridElement;
			if (grid == null)
				return;

			using (var img = new Bitmap(texture)) {
				// The vertical flip lines the image rows up with the grid's upward y, so row 0
				// reads from the bottom of the picture.
				img.RotateFlip(RotateFlipType.Rotate180FlipX);

				// The extra zero keeps Max from running on an empty sequence when there are no
				// rows or columns.
				var maxRowHeight = Enumerable.Concat(grid.Rows.Select(b => b.Fields.GridFields.Sum(bf => bf.Width - ((GridField)bf).DistanceX[0] - ((GridField)bf).DistanceX[1])), new double[1]).Max();
				var maxColWidth = Enumerable.Concat(grid.Columns.Select(b => b.Column.GridFields.Sum(bf => bf.Height - ((GridField)bf).DistanceY[0] - ((GridField)bf).DistanceY[1])), new double[1]).Max();

				var scaleX = (int)Math.Round(img.Width / maxRowHeight);
				var scaleY = (int)Math.Round(img.Height / maxColWidth);
				var smaller = scaleY >= scaleX ? scaleX : scaleY; // maxima image dimension
				for (var i = 0; i < grid.Rows.Count; i++) {
					BaseGridRowElement ros = grid.Rows[i];
					for (int j = 0; j < ros.Fields.GridFields.Count; j++) {
						var curGridField = ros.Fields.GridFields[j] as GridField;

						var cols = (int)Math.Round((curGridField.Width - curGridField.DistanceX[0] - curGridField.DistanceX[1]) * smaller);
						var rows = (int)Math.Round((curGridField.Height - curGridField.DistanceY[0] - curGridField.DistanceY[1]) * smaller);
						var pix = new Bitmap(cols, rows, img.PixelFormat);
						pix.SetResolution(img.HorizontalResolution, img.VerticalResolution);
						curGridField.FieldTexture = pix;
						var currentOffsetX = 0.0;
						if (j > 0) {
							for (var k = j - 1; k >= 0; k--) {
								var gfFollow = grid.Rows[i].Fields.GridFields[k] as GridField;
								currentOffsetX += grid.Rows[i].Fields.GridFields[k].Width - gfFollow.DistanceX[0] - gfFollow.DistanceX[1];
							}
						}
						var offsetX = (int)Math.Round(currentOffsetX * smaller);

						var currentOffsetY = 0.0;
						if (i > 0) {
							for (var k = i - 1 ; k >= 0 ; k--) {
								var gfFollow = grid.Rows[k].Fields.GridFields[j] as GridField;
								currentOffsetY += grid.Rows[k].Fields.GridFields[j].Height - gfFollow.DistanceY[0] - gfFollow.DistanceY[1];
							}
						}

						var offsetY = (int)Math.Round(currentOffsetY * smaller);
						Graphics g = Graphics.FromImage(curGridField.FieldTexture);
						var currentRect = new Rectangle(0, 0, cols, rows);
						var correspondingRect = new Rectangle(offsetX, offsetY, cols, rows);
						g.DrawImage(img, currentRect, correspondingRect, GraphicsUnit.Pixel);
						g.Dispose();
					}
				}
			}
		}

		/// <summary>
		/// Compares new settings with these. rebuildElements records whether element width or
		/// height changed by more than 1e-5. The result is true when that holds or when any border
		/// of the first contour changed.
		/// </summary>
		public virtual bool SetUpdateState(BaseGridProperties newProps) {
			rebuildElements = Math.Abs(newProps.elementWidth - elementWidth) > 1.0e-5 | Math.Abs(newProps.elementHeight - elementHeight) > 1.0e-5;
			return rebuildElements || Math.Abs(newProps.contours[0].LeftBorder - contours[0].LeftBorder) > 1.0e-5 || Math.Abs(newProps.contours[0].RightBorder - contours[0].RightBorder) > 1.0e-5 || Math.Abs(newProps.contours[0].LowerBorder - contours[0].LowerBorder) > 1.0e-5 || Math.Abs(newProps.contours[0].UpperBorder - contours[0].UpperBorder) > 1.0e-5;
		}

		/// <summary>
		/// Adds three default materials, the common grid material and then the profile material
		/// twice, with a texture transform after each attempt. Rows use the second material and
		/// columns the third. Each transform scales by the inverse of the physical texture size
		/// when both sides are non-zero, so a 2 by 0.5 texture gives scales 0.5 and 2. A transform
		/// is added even when its material is missing, so the transform list always gains three
		/// entries while the material list may gain fewer.
		/// </summary>
		public override void CreateDefaultMaterials() {
			AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatGridCommon"), false, true);
			var tm = new Transform3D();
			if (mat != null) {
				materials.Add(mat);
				mat.LoadVisuMaterial();
				if (mat.VisuMaterial != null && mat.VisuMaterial.BaseTexture != null && Math.Abs(mat.VisuMaterial.BaseTexture.PhysicalWidth) > 1e-5 && Math.Abs(mat.VisuMaterial.BaseTexture.PhysicalHeight) > 1e-5) {
					tm.Scale(1d / mat.VisuMaterial.BaseTexture.PhysicalWidth, 1d / mat.VisuMaterial.BaseTexture.PhysicalHeight);
				}
			}
			TextureTransformList.Add(tm);

			mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatProfile"), false, true);
			tm = new Transform3D();
			if (mat != null) {
				materials.Add(mat);
				mat.LoadVisuMaterial();
				if (mat.VisuMaterial != null && mat.VisuMaterial.BaseTexture != null && Math.Abs(mat.VisuMaterial.BaseTexture.PhysicalWidth) > 1e-5 && Math.Abs(mat.VisuMaterial.BaseTexture.PhysicalHeight) > 1e-5) {
					tm.Scale(1d / mat.VisuMaterial.BaseTexture.PhysicalWidth, 1d / mat.VisuMaterial.BaseTexture.PhysicalHeight);
				}
			}
			TextureTransformList.Add(tm);

			mat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatProfile"), false, true);
			tm = new Transform3D();
			if (mat != null) {
				materials.Add(mat);
				mat.LoadVisuMaterial();
				if (mat.VisuMaterial != null && mat.VisuMaterial.BaseTexture != null && Math.Abs(mat.VisuMaterial.BaseTexture.PhysicalWidth) > 1e-5 && Math.Abs(mat.VisuMaterial.BaseTexture.PhysicalHeight) > 1e-5) {
					tm.Scale(1d / mat.VisuMaterial.BaseTexture.PhysicalWidth, 1d / mat.VisuMaterial.BaseTexture.PhysicalHeight);
				}
			}
			TextureTransformList.Add(tm);
		}
	}
}
