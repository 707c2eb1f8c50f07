/*
 * Holds the ordered layer stack of a building element (wall, bearer, foundation, ceiling, floor,
 * cladding) together with the materials list from AECProperties, where materials[i] belongs to
 * layers[i]. The constructor picks default layers by element type and wall subtype. The editing
 * methods insert, clone, swap and remove layers while keeping both lists in step, then refresh the
 * dialog and, where the total width can change, raise ThicknessChanged. Thickness sums the layer
 * widths, and the preview methods draw the stack as 2D polygons and lines centred on the origin.
 * Defaults are read from and written to config categories under per-layer, index-prefixed option
 * keys, and presets go through the registered custom layout file loaders and writers.
 */
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using System;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;

namespace Torvolio.CaltaRa.Elements.Layer
{
	[Serializable]
	public class BaseLayoutProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPresetProvider, IAssignableObjectWithOptions
	{
		/// <summary>
		/// Owned by this instance. Every method here indexes materials by the same position as a
		/// layer, so code that adds or removes a layer must change materials at the same index.
		/// </summary>
		private readonly BaseLayerList layers;

		/// <summary>
		/// Guards against disposing the layers twice. It is set even when disposing is false, so a
		/// later Dispose(true) no longer disposes them.
		/// </summary>
		private bool isDisposed;

		/// <summary>
		/// Static, so it is shared by every instance. StartTransferWizard invokes it with this
		/// instance as sender and null arguments.
		/// </summary>
		public static EventHandler TransferingLayout;

		/// <summary>
		/// Static and shared like TransferingLayout. StartEdit2DWizard invokes it with this
		/// instance as sender and null arguments.
		/// </summary>
		public static EventHandler Editing2DRep;

		/// <summary>
		/// Raised with the Thickness summed at that moment, after InsertLayer,
		/// InsertLayerFromIndex, RemoveLayer and UpdateLayoutChanges.
		/// </summary>
		public event ThicknessChangedFunc ThicknessChanged;

		public BaseLayoutProperties(Type baseObjectType, int subType, bool createDefaultMaterials)
			: base(baseObjectType, subType)
		{
			layers = new BaseLayerList(this, 3);
			// Outer is the fallback. subType is cast only for walls and bearers and only while it
			// lies below the number of WallType values, so a subType of -1 leaves Outer and a wall
			// then gets the 0.365 layer.
			WallType wallType = WallType.Outer;
			if ((baseObjectType == typeof(BaseWall) || baseObjectType == typeof(BaseBearer)) && subType >= 0 && subType < Enum.GetValues(typeof(WallType)).Length)
			{
				wallType = (WallType)subType;
			}

			if (baseObjectType == typeof(BaseWall))
			{
				// Each wall subtype gets one named layer whose width is in the same units that
				// Thickness sums. Dormer gets a parameterless BaseLayer instead.
				switch (wallType)
				{
				case WallType.Outer:
					layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.365, LineProperties.Default));
					break;
				case WallType.CarryingInner:
					layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.175, LineProperties.Default));
					break;
				case WallType.NotCarryingInner:
					layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.115, LineProperties.Default));
					break;
				case WallType.LightWeight:
					layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.1, LineProperties.Default));
					break;
				case WallType.Moveable:
					layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.1, LineProperties.Default));
					break;
				case WallType.Dormer:
					layers.Add(new BaseLayer());
					break;
				default:
					layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.365, LineProperties.Default));
					break;
				}
			}
			else if (baseObjectType == typeof(DivideRoomWall))
			{
				layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.01, LineProperties.Default));
			}
			else if (baseObjectType == typeof(FacadeWall))
			{
				layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.3, LineProperties.Default));
			}
			else if (baseObjectType == typeof(BaseBearer))
			{
				// All three bearer branches currently add the same 0.1 layer.
				switch (wallType)
				{
				case WallType.UnderBeam:
					layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.1, LineProperties.Default));
					break;
				case WallType.UpstandBeam:
					layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.1, LineProperties.Default));
					break;
				default:
					layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strDefaultLayerName"), 0.1, LineProperties.Default));
					break;
				}
			}
			else if (baseObjectType == typeof(BaseStripFoundation))
			{
				layers.Add(new BaseLayer(loadBearing: false, CaltaRa.Resources.Strings.strFerroConcrete, 0.45, LineProperties.Default));
			}
			else if (baseObjectType == typeof(BaseFoundation))
			{
				layers.Add(new BaseLayer(loadBearing: false, CaltaRa.Resources.Strings.strFerroConcrete, 0.45, LineProperties.Default));
			}
			else if (baseObjectType == typeof(BaseInternalCladding))
			{
				// Internal cladding gets two layers, 0.0375 + 0.0125, for a total thickness of
				// 0.05.
				layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strLayerNameBatton"), 0.0375, LineProperties.Default));
				layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strLayerNamePlasterCarton"), 0.0125, LineProperties.Default));
			}
			else if (baseObjectType == typeof(BaseCeiling))
			{
				layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strLayerNameCeiling"), 0.16, LineProperties.Default));
			}
			else if (baseObjectType == typeof(BaseFloor))
			{
				// The floor gets two 0.04 layers, 0.08 in total. CreateDefaultMaterials gives
				// index 0 the top material and index 1 the bottom material.
				layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strLayerNameStoneFloor"), 0.04, LineProperties.Default));
				layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strLayerNameDamping"), 0.04, LineProperties.Default));
			}
			else
			{
				BaseLayer item = new BaseLayer();
				layers.Add(item);
			}

			// When this is false, the materials list is left empty here. A later
			// CreateDefaultMaterials or ReadDefaults call must fill it before the preview methods
			// index Materials per layer.
			if (createDefaultMaterials)
			{
				CreateDefaultMaterials();
			}
		}

		public BaseLayoutProperties(BaseLayoutProperties source)
			: base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source", "Trying to initialize a 'BaseLayoutProperties' object using a null reference.");
			}
			// Each layer is cloned, so the copy and the source do not share BaseLayer objects.
			layers = new BaseLayerList(this, source.Layers.Count);
			foreach (BaseLayer layer in source.Layers)
			{
				layers.Add((BaseLayer)layer.Clone());
			}
			CenterLineAdjustment = source.CenterLineAdjustment;
		}

		protected BaseLayoutProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Only the list itself is restored here. Its owner link is set again in
			// OnDeserialization.
			layers = (BaseLayerList)info.GetValue("Layers", typeof(BaseLayerList));
		}

		public override object Clone()
		{
			return new BaseLayoutProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Layers", layers);
		}

		public override void OnDeserialization(object sender)
		{
			base.OnDeserialization(sender);
			// The layer list is pointed back at this instance once the object graph has been
			// deserialized.
			layers.SetOwner(this);
		}

		protected override void Dispose(bool disposing)
		{
			try
			{
				if (!isDisposed && disposing)
				{
					foreach (BaseLayer layer in layers)
					{
						layer.Dispose();
					}
				}
				isDisposed = true;
			}
			finally
			{
				// base.Dispose runs in the finally block, so it still runs if disposing a layer
				// throws.
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// Fills only the material slots that are missing or null and keeps every material already
		/// present. For example, with two layers and one material, materials[0] stays and a new
		/// material is appended for index 1. The material name comes from the element type. Bearers
		/// fall through to the default layer material.
		/// </summary>
		public override void CreateDefaultMaterials()
		{
			for (int i = 0; i < layers.Count; i++)
			{
				if (materials.Count <= i || materials[i] == null)
				{
					AECMaterial aECMaterial;
					if (base.BaseObjectType == typeof(BaseWall) || base.BaseObjectType == typeof(BaseStripFoundation))
					{
						if (base.BaseObjectType == typeof(BaseStripFoundation))
						{
							aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFoundationCommon"), false, true);
						}
						else
						{
							aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatWallLayerCommon"), false, true);
						}
					}
					else if (base.BaseObjectType == typeof(BaseCeiling))
					{
						aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatCeilingLayerCommon"), false, true);
					}
					else if (base.BaseObjectType == typeof(BaseFloor))
					{
						if (i == 0)
						{
							aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFloorLayerTop"), false, true);
						}
						else
						{
							aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFloorLayerBottom"), false, true);
						}
					}
					else if (base.BaseObjectType == typeof(BaseInternalCladding))
					{
						aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatRoofInternalCladding"), false, true);
					}
					else if (base.BaseObjectType == typeof(BaseFoundation))
					{
						aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFoundationCommon"), false, true);
					}
					else
					{
						aECMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatDefaultLayer"), false, true);
					}

					if (aECMaterial != null)
					{
						// Bearer and foundation materials are switched to a pure colour fill. The
						// cast assumes their FillStyle is a FillProperties.
						if (base.BaseObjectType == typeof(BaseBearer))
						{
							((FillProperties)aECMaterial.FillStyle).FillStyle = FillStyle.PureColorFill;
						}
						else if (base.BaseObjectType == typeof(BaseStripFoundation) || base.BaseObjectType == typeof(BaseFoundation))
						{
							((FillProperties)aECMaterial.FillStyle).FillStyle = FillStyle.PureColorFill;
						}

						// The loop runs over ascending i, so appending when the slot lies beyond
						// Count puts the material at index i.
						if (materials.Count <= i)
						{
							materials.Add(aECMaterial);
						}
						else
						{
							materials[i] = aECMaterial;
						}
					}
				}
			}
		}

		public BaseLayerList Layers => layers;

		public double Thickness
		{
			get
			{
				// Example: the default floor gives 0.04 + 0.04 = 0.08. An empty stack gives 0.
				double num = 0.0;
				foreach (BaseLayer layer in layers)
				{
					num += layer.Width;
				}
				return num;
			}
		}

		public double BearingDepth
		{
			get
			{
				// Sums from the last layer backwards and stops at the first layer that is not
				// load-bearing. Widths [0.1, 0.2, 0.15] with bearing [true, false, true] give
				// 0.15. An empty stack gives 0.
				double num = 0.0;
				for (int num2 = layers.Count - 1; num2 >= 0; num2--)
				{
					if (!layers[num2].LoadBearing)
					{
						break;
					}
					num += layers[num2].Width;
				}
				return num;
			}
		}

		public CenterlineAdjustmentType CenterLineAdjustment
		{
			get;
			set;
		}

		/// <summary>
		/// index may equal Count, which appends. A default material is inserted at the same index
		/// so the two lists stay aligned.
		/// </summary>
		public void InsertLayer(int index)
		{
			if (index < 0 || index > layers.Count)
			{
				throw new BaseInvalidOperationException("InsertLayer: Invalid index provided!");
			}

			layers.Insert(index, new BaseLayer());
			materials.Insert(index, AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatDefaultLayer"), false, true));
			this.FireUpdateDialog(null);
			if (this.ThicknessChanged != null)
			{
				this.ThicknessChanged(new ThicknessChangedEventArgs(Thickness));
			}
		}

		/// <summary>
		/// On an empty stack both indices are ignored, and a single default 0.1 layer with its
		/// default material is added. Otherwise the layer at index and its material are cloned and
		/// inserted at newIndex, which may equal Count. For example, layers [A, B] with index 0 and
		/// newIndex 2 give [A, B, A'].
		/// </summary>
		public void InsertLayerFromIndex(int index, int newIndex)
		{
			if (layers.Count == 0)
			{
				layers.Add(new BaseLayer(loadBearing: false, ResourceHelper.GetString("strLayerNameDefault"), 0.1, LineProperties.Default));
				CreateDefaultMaterials();
			}
			else
			{
				if (index < 0 || index >= layers.Count)
				{
					throw new BaseInvalidOperationException("InsertLayerFromIndex: Invalid index provided!");
				}

				if (newIndex < 0 || newIndex > layers.Count)
				{
					throw new BaseInvalidOperationException("InsertLayerFromIndex: Invalid index provided!");
				}

				layers.Insert(newIndex, (BaseLayer)layers[index].Clone());
				materials.Insert(newIndex, (AECMaterial)((ICloneable)materials[index]).Clone());
			}

			this.FireUpdateDialog(null);
			if (this.ThicknessChanged != null)
			{
				this.ThicknessChanged(new ThicknessChangedEventArgs(Thickness));
			}
		}

		/// <summary>
		/// Both layers and their materials change places. ThicknessChanged is not raised because
		/// the total width is unchanged.
		/// </summary>
		public void SwapLayer(int index1, int index2)
		{
			if (index1 < 0 || index1 >= layers.Count || index2 < 0 || index2 >= layers.Count)
			{
				throw new BaseInvalidOperationException("SwapLayer: Invalid index provided!");
			}

			BaseLayer value = layers[index1];
			layers[index1] = layers[index2];
			layers[index2] = value;
			IAECMaterial iAECMaterial = materials[index1];
			IAECMaterial iAECMaterial2 = materials[index2];
			materials[index2] = null;
			materials[index1] = iAECMaterial2;
			materials[index2] = iAECMaterial;
			this.FireUpdateDialog(null);
		}

		public void RemoveLayer(int index)
		{
			if (index < 0 || index >= layers.Count)
			{
				throw new BaseInvalidOperationException("RemoveLayer: Invalid index provided!");
			}

			// The material is removed together with its layer so the two lists stay aligned by
			// index. Later layers then have their MaterialIndex reduced by one so it still matches
			// their new position.
			materials.RemoveAt(index);
			layers.RemoveAt(index);
			for (int i = index; i < layers.Count; i++)
			{
				layers[i].MaterialIndex--;
			}
			this.FireUpdateDialog(null);
			if (this.ThicknessChanged != null)
			{
				this.ThicknessChanged(new ThicknessChangedEventArgs(Thickness));
			}
		}

		/// <summary>
		/// When ThicknessChanged has handlers, only the event fires and the dialog refresh is
		/// skipped. Without handlers, the dialog is refreshed instead.
		/// </summary>
		public void UpdateLayoutChanges()
		{
			if (this.ThicknessChanged != null)
			{
				this.ThicknessChanged(new ThicknessChangedEventArgs(Thickness));
			}
			else
			{
				this.FireUpdateDialog(null);
			}
		}

		/// <summary>
		/// Growing adds the whole difference to the first layer. Shrinking scales every layer by
		/// the same factor. For example, [0.2, 0.1] set to 0.45 gives [0.35, 0.1], and set to 0.15
		/// gives factor 0.5 and [0.1, 0.05]. A near-equal target returns before any dialog refresh,
		/// and ThicknessChanged is not raised here.
		/// </summary>
		public void AdjustLayout(double newThickness)
		{
			double thickness = Thickness;
			if (Util.NearEqual(thickness, newThickness))
			{
				return;
			}
			if (thickness < newThickness)
			{
				layers[0].Width += newThickness - thickness;
			}
			else
			{
				for (int i = 0; i < layers.Count; i++)
				{
					layers[i].Width *= newThickness / thickness;
				}
			}
			this.FireUpdateDialog(null);
		}

		/// <summary>
		/// In preview coordinates, y runs from +T/2 at the first layer down to -T/2, and x spans
		/// from -ratio*T/2 to +ratio*T/2. For example, with T = 0.3 and ratio 2, x spans [-0.3,
		/// 0.3] and a first layer of width 0.1 covers y from 0.15 to 0.05. Materials must hold a
		/// fill for each layer index.
		/// </summary>
		public V2DObjectList GetPreviewV2DObjects(double ratio, bool ignoreRotation)
		{
			V2DObjectList v2DObjectList = new V2DObjectList();
			double num = Thickness;
			int num2 = 0;
			double num3 = ratio * num / 2.0;
			double num4 = (0.0 - ratio) * num / 2.0;
			double x = num3;
			double num5 = num / 2.0;
			double num6 = (0.0 - num) / 2.0;
			double y = num5;
			foreach (BaseLayer layer in layers)
			{
				double width = layer.Width;
				Poly2 poly = new Poly2();
				poly.Points.Add(new Vector2(num4, num5));
				poly.Points.Add(new Vector2(num4, num5 - width));
				poly.Points.Add(new Vector2(x, num5 - width));
				poly.Points.Add(new Vector2(x, num5));
				poly.Closed = true;
				HatchFillProperties fillProps;
				// With ignoreRotation, a copy of the fill with rotation 0 is used, so the
				// material's own fill keeps its rotation. Otherwise the material's fill object is
				// used directly.
				if (ignoreRotation)
				{
					fillProps = new HatchFillProperties(Materials[num2].FillStyle);
					fillProps.Rotation = 0.0;
				}
				else
				{
					fillProps = Materials[num2].FillStyle;
				}

				V2DPolygon item = new V2DPolygon(new Poly2Ex(poly), fillProps, LineProperties.Empty, V2DObjectBehaviorFlags.All, 1);
				v2DObjectList.Add(item);
				num2++;
				num3 -= width;
				num5 -= width;
			}
			num2 = 0;
			num3 = x;
			num5 = y;
			// The second pass draws a separator at the bottom edge of every layer except the last,
			// using that layer's Separator line properties with the width set to 0.01.
			foreach (BaseLayer layer2 in layers)
			{
				double width2 = layer2.Width;
				if (num2 < layers.Count - 1)
				{
					V2DLine v2DLine = V2DLine.CreateFromLine(new Line2(num4, num5 - width2, x, num5 - width2), layer2.Separator, V2DObjectBehaviorFlags.Modifiable | V2DObjectBehaviorFlags.UserEditable);
					v2DLine.LineProps.Width = 0.01f;
					v2DObjectList.Add(v2DLine);
				}
				num2++;
				num3 -= width2;
				num5 -= width2;
			}
			// The frame has thin top and bottom lines of width T/6 and two centre-dash verticals
			// at the ends of width T/4, each extending T/10 past the top and bottom. With T = 0.3,
			// the verticals run from y = -0.18 to 0.18.
			LineProperties lineProperties = new LineProperties(LineStyle.CenterDash);
			lineProperties.PenStyle = PenStyle.Solid;
			lineProperties.Width = (float)num / 4f;
			LineProperties lineProperties2 = new LineProperties();
			lineProperties2.Width = (float)num / 6f;
			V2DLine item2 = V2DLine.CreateFromLine(new Line2(num4, y, x, y), lineProperties2, V2DObjectBehaviorFlags.Modifiable | V2DObjectBehaviorFlags.UserEditable);
			v2DObjectList.Add(item2);
			item2 = V2DLine.CreateFromLine(new Line2(num4, num6, x, num6), lineProperties2, V2DObjectBehaviorFlags.Modifiable | V2DObjectBehaviorFlags.UserEditable);
			v2DObjectList.Add(item2);
			item2 = V2DLine.CreateFromLine(new Line2(num4, num6 - num / 10.0, num4, y + num / 10.0), lineProperties, V2DObjectBehaviorFlags.Modifiable | V2DObjectBehaviorFlags.UserEditable);
			v2DObjectList.Add(item2);
			item2 = V2DLine.CreateFromLine(new Line2(x, num6 - num / 10.0, x, y + num / 10.0), lineProperties, V2DObjectBehaviorFlags.Modifiable | V2DObjectBehaviorFlags.UserEditable);
			v2DObjectList.Add(item2);
			v2DObjectList.GetBoundingBox();
			return v2DObjectList;
		}

		/// <summary>
		/// A picture of the layout's section (<see cref="GetPreviewV2DObjects"/>, drawn like the
		/// layout preview control): laid out in a preview of viewWidth x viewHeight pixels and
		/// scaled to width x height.
		/// </summary>
		public System.Drawing.Image CreatePreviewImage(int width, int height, bool ignoreRotation, int viewWidth, int viewHeight)
		{
			// The using block disposes the preview control once GetImage returns, so only the
			// returned image outlives this call.
			using (Torvolio.CaltaRa.Controls.Layer.LayoutPreview preview = new Torvolio.CaltaRa.Controls.Layer.LayoutPreview())
			{
				preview.Size = new System.Drawing.Size(viewWidth, viewHeight);
				preview.IgnoreRotation = ignoreRotation;
				preview.LayoutProperties = this;
				return preview.GetImage(width, height);
			}
		}

		/// <summary>
		/// previewPos.y is shifted by T/2, so the walk measures height above the bottom, starting
		/// at T for the first layer. With T = 0.3 and layers [0.1, 0.2], y = 0.1 gives 0.25, which
		/// falls in (0.2, 0.3) and returns the first layer. The bounds are strict, so a point
		/// exactly on a boundary returns null. x is not used.
		/// </summary>
		public BaseLayer GetPreviewLayerByPos(Vector2 previewPos)
		{
			double num = Thickness;
			_ = 2.0 / num;
			double num2 = previewPos.y + num / 2.0;
			int num3 = 0;
			double num4 = num;
			foreach (BaseLayer layer in layers)
			{
				double width = layer.Width;
				if (num2 < num4 && num2 > num4 - width)
				{
					return layer;
				}
				num3++;
				num4 -= width;
			}
			return null;
		}

		/// <summary>
		/// The name comes from GlobalConfig, resolved from the element type, the subtype and this
		/// instance.
		/// </summary>
		public override string GetCategoryName(CyConfigCategoryType categoryType)
		{
			if (base.BaseObjectType == typeof(BaseWall) && base.Parent != null && base.Parent is BaseWall && subType >= 0)
			{
				_ = (WallType)subType;
				Enum.GetValues(typeof(WallType)).GetUpperBound(0);
			}
			return GlobalConfig.GetCategoryName(categoryType, type, subType, this);
		}

		/// <summary>
		/// Copying onto itself returns at once. A destination of another type is rejected before
		/// base.CopyValuesTo runs, so it is left unchanged. Layer values are copied by the list's
		/// own CopyValuesTo, and CenterLineAdjustment is copied as well.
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

			BaseLayoutProperties baseLayoutProperties = destination as BaseLayoutProperties;
			if (baseLayoutProperties == null)
			{
				throw new BaseArgumentException("Parameter has not type 'BaseLayoutProperties'.", "destination");
			}

			base.CopyValuesTo(destination);
			layers.CopyValuesTo(baseLayoutProperties.layers);
			baseLayoutProperties.CenterLineAdjustment = CenterLineAdjustment;
		}

		/// <summary>
		/// The adding and added notifications fire in that order on the same event arguments, and
		/// the method always returns true.
		/// </summary>
		public virtual bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(e);
			FireAddedDialogPages(e);
			return true;
		}

		/// <summary>
		/// A LayoutFile option is tried first. Its path is resolved through the custom layout file
		/// type, and if the file exists and a layout loader matches, the loaded layout is copied in
		/// and true is returned, skipping the material handling below. Otherwise the layers are
		/// read from per-index options.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool result = true;
			bool missingMaterial = false;
			// Layers are collected in a separate list, so the current stack is replaced only when
			// at least one indexed layer was found.
			BaseLayerList baseLayerList = new BaseLayerList(this, 3);
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory != null)
			{
				CyConfigOption cyConfigOption = configCategory.Options["LayoutFile"];
				if (cyConfigOption != null && cyConfigOption.ValueType == CyConfigValueType.String && cyConfigOption.Value != null)
				{
					string path = (string)cyConfigOption.Value;
					string text = null;
					ILayoutLoader layoutLoader = null;
					IORegister iORegister = IOManager.IORegistry[AECManager.CustomLayoutFileTypeID];
					if (iORegister != null)
					{
						text = iORegister.DefaultPaths.GetAbsolutePath(path);
						layoutLoader = iORegister.FindLoaderByExtension(text) as ILayoutLoader;
					}

					if (!string.IsNullOrEmpty(text) && File.Exists(text) && layoutLoader != null)
					{
						CopyValuesFrom(layoutLoader.Load(text));
						return true;
					}
				}

				// Materials are cleared before the loop, which then fills them per index from the
				// user materials. When a user material is missing, a default is created for that
				// index after the loop instead.
				materials.Clear();
				int num = 0;
				while (true)
				{
					BaseLayer baseLayer = new BaseLayer();
					// For walls, each layer starts from the existing layer at the same index, so
					// options that are absent keep the current values. Other types start from a
					// default BaseLayer.
					if (type == typeof(BaseWall) && num < layers.Count)
					{
						baseLayer.CopyValuesFrom(layers[num]);
					}

					// Whether the LoadBearing key exists decides whether layer num exists. The
					// first missing key ends the loop, and missing it at index 0 makes the result
					// false. Name and Width are optional.
					cyConfigOption = configCategory.Options[$"{num}{CyConfig.DefaultPrefixIndexSeparator}LoadBearing"];
					if (cyConfigOption == null)
					{
						if (num == 0)
						{
							result = false;
						}
						break;
					}

					if (cyConfigOption.Value != null)
					{
						baseLayer.LoadBearing = (bool)cyConfigOption.Value;
					}

					cyConfigOption = configCategory.Options[$"{num}{CyConfig.DefaultPrefixIndexSeparator}Name"];
					if (cyConfigOption != null && cyConfigOption.Value != null)
					{
						baseLayer.Name = (string)cyConfigOption.Value;
					}

					cyConfigOption = configCategory.Options[$"{num}{CyConfig.DefaultPrefixIndexSeparator}Width"];
					if (cyConfigOption != null && cyConfigOption.Value != null)
					{
						baseLayer.Width = (double)cyConfigOption.Value;
					}

					// PrefixIndex is set so the separator reads its own index-prefixed keys.
					eventArgs.PrefixIndex = num;
					baseLayer.Separator.ReadDefaults(eventArgs);
					// The user material is looked up by type description, subtype and layer index.
					// A null placeholder keeps later materials at their layer's index.
					AECMaterial aECMaterial = AECManager.UserMaterials[UniqueTypeDescription, base.BaseObjectSubType, num];
					if (aECMaterial == null)
					{
						materials.Add(null);
						missingMaterial = true;
					}
					else
					{
						materials.Add(aECMaterial);
					}

					baseLayerList.Add(baseLayer);
					num++;
				}
			}
			else
			{
				result = false;
			}

			// If no layer was read, the materials were still cleared above, so the check below
			// finds fewer materials than layers and rebuilds the defaults for the layers that were
			// kept.
			if (result)
			{
				layers.Clear();
				layers.AddRange(baseLayerList);
			}

			// Example: two layers are read and the user material for index 1 is missing. That slot
			// is null, so CreateDefaultMaterials fills only index 1.
			if (materials.Count < layers.Count || missingMaterial)
			{
				CreateDefaultMaterials();
			}

			return result;
		}

		/// <summary>
		/// All options in the category are cleared first. This stops keys from a higher index
		/// lingering after a layer is removed, which matters because ReadDefaults stops at the
		/// first missing LoadBearing key. Each option is looked up with the second argument true
		/// and is written only when it is non-null.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
			{
				return false;
			}

			configCategory.Options.Clear();
			CyConfigOption cyConfigOption = null;
			for (int i = 0; i < layers.Count; i++)
			{
				cyConfigOption = configCategory.Options[$"{i}{CyConfig.DefaultPrefixIndexSeparator}LoadBearing", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = layers[i].LoadBearing;
				}

				cyConfigOption = configCategory.Options[$"{i}{CyConfig.DefaultPrefixIndexSeparator}Name", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = layers[i].Name;
				}

				cyConfigOption = configCategory.Options[$"{i}{CyConfig.DefaultPrefixIndexSeparator}Width", true];
				if (cyConfigOption != null)
				{
					cyConfigOption.Value = layers[i].Width;
				}

				eventArgs.PrefixIndex = i;
				layers[i].Separator.WriteDefaults(eventArgs);
				// Materials are stored in UserMaterials under the same type, subtype and index key
				// that ReadDefaults looks up.
				AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, subType, i, materials[i] as AECMaterial));
			}

			AECManager.UserMaterials.Write();
			// The result is whatever PersistChanges reports, after the user materials have been
			// written.
			return configCategory.Configuration.PersistChanges();
		}

		/// <summary>
		/// The current materials are disposed and cleared, values are copied from a fresh default
		/// instance for the same type and subtype, and then the Default config category is read
		/// over them.
		/// </summary>
		public void InitPresetData()
		{
			DisposeAndClearMaterials();
			CopyValuesFrom(new BaseLayoutProperties(base.BaseObjectType, base.BaseObjectSubType, createDefaultMaterials: true));
			CyDialogDefaultsEventArgs cyDialogDefaultsEventArgs = new CyDialogDefaultsEventArgs();
			cyDialogDefaultsEventArgs.ConfigCategory = GlobalConfig.Categories[GetCategoryName(CyConfigCategoryType.Default)];
			ReadDefaults(cyDialogDefaultsEventArgs);
			this.FireUpdateDialog(null);
		}

		/// <summary>
		/// Returns false when no custom layout file type is registered, when the dialog is
		/// cancelled, or when the chosen loader is not a layout loader. After loading,
		/// ThicknessChanged handlers are notified and the dialog is refreshed.
		/// </summary>
		public bool LoadPresetData()
		{
			IORegister iORegister = IOManager.IORegistry[AECManager.CustomLayoutFileTypeID];
			if (iORegister == null)
			{
				return false;
			}

			CyOpenFileDialog cyOpenFileDialog = new CyOpenFileDialog(AECManager.CustomLayoutFileTypeID, iORegister.Loaders);
			cyOpenFileDialog.InitialFolder = new FileSystemFolder(iORegister.DefaultPaths.GetDefaultPath());
			if (DialogResult.OK == cyOpenFileDialog.ShowDialog())
			{
				if (!(cyOpenFileDialog.ChosenLoader is ILayoutLoader layoutLoader))
				{
					return false;
				}

				BaseLayoutProperties data = layoutLoader.Load(cyOpenFileDialog.ChosenFile);
				CopyValuesFrom(data);
				UpdateLayoutChanges();
				this.FireUpdateDialog(null);
				return true;
			}
			return false;
		}

		/// <summary>
		/// Returns false when no file type is registered, when the dialog is cancelled, or when the
		/// writer is not a layout writer. Otherwise the writer's result is returned.
		/// </summary>
		public bool SavePresetData()
		{
			IORegister iORegister = IOManager.IORegistry[AECManager.CustomLayoutFileTypeID];
			if (iORegister == null)
			{
				return false;
			}

			CySaveFileDialog cySaveFileDialog = new CySaveFileDialog(AECManager.CustomLayoutFileTypeID, iORegister.Writers);
			cySaveFileDialog.InitialFolder = new FileSystemFolder(iORegister.DefaultPaths.GetDefaultPath());
			if (DialogResult.OK == cySaveFileDialog.ShowDialog())
			{
				ILayoutWriter iLayoutWriter = cySaveFileDialog.ChosenWriter as ILayoutWriter;
				if (iLayoutWriter == null)
				{
					return false;
				}

				return iLayoutWriter.Write(this, cySaveFileDialog.ChosenFile);
			}
			return false;
		}

		/// <summary>
		/// Acts only for a wall parent and a non-null control. RelatedWallSide is first set to 1
		/// and then replaced by the selected index when the control is a
		/// WallThicknessOptionsControl.
		/// </summary>
		public void SettingValue(PropertyInfo propertyInfo, UserControl optionsControl)
		{
			if (optionsControl == null || !(base.Parent is BaseWall baseWall))
			{
				return;
			}

			baseWall.Props.RelatedWallSide = 1;
			if (optionsControl is WallThicknessOptionsControl wallThicknessOptionsControl)
			{
				baseWall.Props.RelatedWallSide = wallThicknessOptionsControl.SelectedIndex;
			}
		}

		/// <summary>
		/// Copies the summed layer Thickness into the parent wall's properties, but only for a wall
		/// thickness options control.
		/// </summary>
		public void SetValue(PropertyInfo propertyInfo, UserControl optionsControl)
		{
			if (optionsControl != null && base.Parent is BaseWall baseWall && optionsControl is WallThicknessOptionsControl)
			{
				baseWall.Props.Thickness = Thickness;
			}
		}

		public void StartTransferWizard()
		{
			if (TransferingLayout != null)
			{
				TransferingLayout(this, null);
			}
		}

		public void StartEdit2DWizard()
		{
			if (Editing2DRep != null)
			{
				Editing2DRep(this, null);
			}
		}
	}
	/// <summary>
	/// A plain holder for the new total thickness passed to ThicknessChanged handlers. It does not
	/// derive from EventArgs.
	/// </summary>
	public class ThicknessChangedEventArgs
	{
		private double thickness;

		public ThicknessChangedEventArgs(double thickness)
		{
			this.thickness = thickness;
		}

		public double Thickness
		{
			get
			{
				return thickness;
			}
			set
			{
				thickness = value;
			}
		}
	}
}
