/*
 * Describes the ordered layer build-up of a wall, bearer, cladding, ceiling or floor and keeps the
 * inherited Materials list matched to it index by index, so that material i belongs to layer i.
 * The constructor seeds default layers from the object type and subtype; insert, duplicate, swap
 * and remove edit both lists at the same index and then refresh the dialog and, where the total
 * changes, raise ThicknessChanged. ReadDefaults and WriteDefaults store the layers in a config
 * category as options named by a prefix, the separator and the layer index, and store materials in
 * AECManager.UserMaterials under the same index. The preset methods load and save whole layouts
 * through the loaders and writers registered for the custom layout file type. Thickness is never
 * stored; it is summed from the layer widths on each read.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Runtime.Serialization;
using System.Reflection;
using System.Security.Permissions;

using Brivelin.CyAEC;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Materials;
using Brivelin.CyAEC.Elements.Wall;

using Brivelin.CyCore;
using Brivelin.CyCore.V2D;
using Brivelin.CyCore.Collections;

using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;

using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Configuration;

namespace Brivelin.CyAEC.Elements.Layer
{
    /// <summary>
    /// Summary description for BaseLayoutProperties.
    /// </summary>
    [Serializable]
	public class BaseLayoutProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPresetProvider, IAssignableObjectWithOptions
	{
		#region Fields

        /// <summary>
        /// WallType value held as an int, or -1 when the subtype given to the constructor is
        /// outside the enum's index range; GetCategoryName and WriteDefaults check this range again
        /// before using it.
        /// </summary>
        private int parentWallType;

        /// <summary>
        /// Layers in order, index 0 first; the preview draws index 0 at the top, and BearingDepth
        /// counts from the last index backward.
        /// </summary>
        private BaseLayerList layers;

        /// <summary>
        /// Backing delegate for ThicknessChanged; it is null while nobody subscribes, and every
        /// raise site checks for that.
        /// </summary>
        private ThicknessChangedFunc thicknessChanged;

		#endregion
		#region Constructor and Initialization

        /// <summary>
        /// Builds a default layer set for the exact object type; subclasses of the listed types
        /// fall to the last branch and get one default-constructed layer. Example: an Outer
        /// BaseWall gets one 0.365 layer, and LightWeight or Moveable get 0.0125 + 0.075 + 0.0125 =
        /// 0.1 in total.
        /// </summary>
        public BaseLayoutProperties(Type baseObjectType, int subType, bool createDefaultMaterials)
            : base(baseObjectType, subType)
        {
            parentWallType = subType;
            // GetUpperBound(0) on the enum value array is the count minus one, so only 0 through
            // that index is kept; anything else becomes -1.
            if (parentWallType < 0 ||
                parentWallType > Enum.GetValues(typeof(WallType)).GetUpperBound(0))
            {
                parentWallType = -1;
            }
            // A -1 cast to WallType matches no case label, so the switches below take their
            // default branch.
            WallType t = (WallType)parentWallType;
            this.layers = new BaseLayerList();
            if (baseObjectType == typeof(BaseWall))
            {
                switch (t)
                {
                    case WallType.Outer:
                        this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName1"), 0.365, LineProperties.Default));
                        break;
                    case WallType.CarryingInner:
                        this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName1"), 0.175, LineProperties.Default));
                        break;
                    case WallType.NotCarryingInner:
                        int index = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName1"), 0.115, LineProperties.Default));
                        break;
                    case WallType.LightWeight:
                        int item1 = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName2"), 0.0125, LineProperties.Default));
                        this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName3"), 0.075, LineProperties.Default));
                        int item2 = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName2"), 0.0125, LineProperties.Default));
                        break;
                    case WallType.Moveable:
                        int item3 = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName2"), 0.0125, LineProperties.Default));
                        this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName3"), 0.075, LineProperties.Default));
                        int item4 = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName2"), 0.0125, LineProperties.Default));
                        break;
                    case WallType.Dormer:
                        // Dormer walls start with a single default-constructed layer, not a named
                        // width.
                        int index1 = this.layers.Add(new BaseLayer());
                        break;
                    default:
                        int index2 = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName1"), 0.365, LineProperties.Default));
                        break;
                }
            }
            else if (baseObjectType == typeof(DivideRoomWall))
            {
                int index = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Wall.DivideRoomWallFootLayerName"), 0.01, LineProperties.Default));
            }
            else if (baseObjectType == typeof(BaseBearer))
            {
                switch (t)
                {
                    case WallType.UnderBeam:
                        int index = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName1"), 0.1, LineProperties.Default));
                        break;
                    case WallType.UpstandBeam:
                        int index1 = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName1"), 0.1, LineProperties.Default));
                        break;
                    default:
                        int index2 = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName1"), 0.1, LineProperties.Default));
                        break;
                }
            }
            else if (baseObjectType == typeof(BaseInternalCladding))
            {
                // Three times 0.0125 gives 0.0375, so cladding starts at 0.0375 + 0.0125 = 0.05
                // thick.
                double db = 0.0125 * 3;
                this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName4"), db, LineProperties.Default));
                this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName2"), 0.0125, LineProperties.Default));
            }
            else if (baseObjectType == typeof(BaseCeiling))
            {
                double db = 0.16;
                int index = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName5"), db, LineProperties.Default));
            }
            else if (baseObjectType == typeof(BaseFloor))
            {
                // Two 0.04 layers, so a new floor is 0.08 thick; CreateDefaultMaterials gives
                // layer 0 a different material from layer 1.
                int index1 = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName6"), 0.04, LineProperties.Default));
                int index2 = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("CyAEC.Common.WallFootLayerName7"), 0.04, LineProperties.Default));
            }
            else
            {
                BaseLayer layer = new BaseLayer();
                this.layers.Add(layer);
            }

            // When false, Materials is not filled here, so the caller must supply one material per
            // layer before the preview, SwapLayer or WriteDefaults index into it.
            if (createDefaultMaterials)
            {
                CreateDefaultMaterials();
            }
        }

        /// <summary>
        /// Copy constructor: the layer values go into a new BaseLayerList object, so this instance
        /// never shares the source's list object.
        /// </summary>
        public BaseLayoutProperties(BaseLayoutProperties source)
            : base(source)
        {
            // The base constructor has already run with source by this point, so this check only
            // guards the layer copy.
            if (source == null)
            {
                throw new BaseArgumentNullException("source", "BaseLayoutProperties.Constructor()");
            }

            this.layers = new BaseLayerList();
            this.layers.CopyValuesFrom(source.Layers);

            parentWallType = source.ParentWallType;
        }

        /// <summary>
        /// Deserialization constructor: only the "layers" entry written by GetObjectData is read
        /// here; parentWallType keeps its field default of 0, and layer parents are reattached in
        /// OnDeserialization.
        /// </summary>
        protected BaseLayoutProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            this.layers = (BaseLayerList)info.GetValue("layers", typeof(BaseLayerList));
        }

		#endregion
		#region Events

        /// <summary>
        /// Raised with the new summed Thickness after inserts, removals and UpdateLayoutChanges,
        /// but not after SwapLayer or AdjustLayout.
        /// </summary>
        public event ThicknessChangedFunc ThicknessChanged
        {
            add
            {
                this.thicknessChanged += value;
            }
            remove
            {
                this.thicknessChanged -= value;
            }
        }
		#endregion
		#region Methods

        /// <summary>
        /// Index may equal Count, which appends. An empty layer and a new default "CyMaterial"
        /// material go in at the same index so the two lists stay aligned, then the dialog
        /// refreshes and the new total is announced.
        /// </summary>
        public void InsertLayer(int index)
        {
            if (index < 0 || this.layers.Count < index)
            {
                throw new BaseInvalidOperationException("BaseLayoutProperties.InsertLayer(int)");
            }
            this.layers.Insert(index, new BaseLayer());
            
            this.Materials.Insert(index, AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial"), false, true));
            this.FireUpdateDialog(null);
            if (this.thicknessChanged != null)
            {
                this.thicknessChanged(new ThicknessChangedEventArgs(this.Thickness));
            }
        }

        /// <summary>
        /// Duplicates the layer and material at index into position newIndex; both indexes refer to
        /// positions before the insert. Example: layers [A, B] with index 0 and newIndex 2 give [A,
        /// B, copy of A]. On an empty list it ignores both indexes and adds one 0.1 layer plus
        /// default materials.
        /// </summary>
        public void InsertLayerFromIndex(int index, int newIndex)
        {
            if (this.layers.Count == 0)
            {
                int item = this.layers.Add(new BaseLayer(false, ResourceHelper.GetString("BaseLayoutProperties.LayerName"), 0.1, LineProperties.Default));
                CreateDefaultMaterials();
            }
            else
            {
                if (index < 0 || this.layers.Count <= index)
                {
                    throw new BaseInvalidOperationException("BaseLayoutProperties.InsertLayer(int)");
                }
                if (newIndex < 0 || this.layers.Count < newIndex)
                {
                    throw new BaseInvalidOperationException("BaseLayoutProperties.InsertLayer(int)");
                }
                // The copy of layers[index] is built before Insert runs, and Materials[index] is
                // read before the material insert, so both copies come from the original item even
                // when newIndex <= index.
                this.layers.Insert(newIndex, new BaseLayer(this.layers[index]));
                this.Materials.Insert(newIndex, (AECMaterial)this.Materials[index].Clone());
            }

            this.FireUpdateDialog(null);
            if (this.thicknessChanged != null)
            {
                this.thicknessChanged(new ThicknessChangedEventArgs(this.Thickness));
            }
        }

        /// <summary>
        /// Exchanges two layers and their materials; the total does not change, so only the dialog
        /// is refreshed. Equal indexes leave both lists as they were.
        /// </summary>
        public void SwapLayer(int index1, int index2)
        {
            if (index1 < 0 || this.layers.Count <= index1 || 
                index2 < 0 || this.layers.Count <= index2)
            {
                throw new BaseInvalidOperationException("BaseLayoutProperties.SwapLayer(int,int)");
            }
            BaseLayer bl = this.layers[index1];
            this.layers[index1] = this.layers[index2];
            this.layers[index2] = bl;

            IAECMaterial mat1 = Materials[index1];
            IAECMaterial mat2 = Materials[index2];

            // Slot index2 is cleared first, so mat2 is never held in two slots at once while the
            // two assignments run.
            Materials[index2] = null;

            Materials[index1] = mat2;
            Materials[index2] = mat1;

            this.FireUpdateDialog(null);
        }

        /// <summary>
        /// Removes the layer and its material at the same index, then refreshes the dialog and
        /// announces the smaller total.
        /// </summary>
        public void RemoveLayer(int index)
        {
            if (index < 0 || this.layers.Count <= index)
            {
                throw new BaseInvalidOperationException("BaseLayoutProperties.RemoveLayer(int)");
            }
            this.layers.RemoveAt(index);
            this.Materials.RemoveAt(index);
            this.FireUpdateDialog(null);
            if (this.thicknessChanged != null)
            {
                this.thicknessChanged(new ThicknessChangedEventArgs(this.Thickness));
            }
        }

        /// <summary>
        /// Either announces the current total to ThicknessChanged subscribers or, when there are
        /// none, refreshes the dialog; it never does both.
        /// </summary>
        public void UpdateLayoutChanges()
        {
            if (this.thicknessChanged != null)
            {
                this.thicknessChanged(new ThicknessChangedEventArgs(this.Thickness));
            }
            else
            {
                this.FireUpdateDialog(null);
            }
        }

        /// <summary>
        /// Growth goes entirely into layer 0, so at least one layer must exist; shrinking scales
        /// every layer by the same factor. Example: widths 0.2 and 0.1 (total 0.3) set to 0.4 give
        /// 0.3 and 0.1; set to 0.15 the factor is 0.5, giving 0.1 and 0.05. Only the dialog is
        /// refreshed here.
        /// </summary>
        public void AdjustLayout(double newThickness)
        {
            double oldThickness = this.Thickness;
            if (Util.NearEqual(oldThickness, newThickness))
            {
                return;
            }
            if (oldThickness < newThickness)
            {
                // adjust innerBrick Thickness to newThickness
                this.layers[0].Width += newThickness - oldThickness;
            }
            else
            {
                // adjust all layers to newThickness
                for (int i = 0; i < this.layers.Count; i++)
                {
                    this.layers[i].Width *= newThickness / oldThickness;
                }
            }
            this.FireUpdateDialog(null);
        }

        /// <summary>
        /// Draws the layers as stacked bands scaled so the total fills y from 1 down to -1 and x
        /// from -1 to 1. Example: widths 0.2 and 0.1 give w = 2 / 0.3 ≈ 6.667, so the first band
        /// spans 1 to about -0.333 and the second spans down to -1. Each band is filled with the
        /// material at the same index, so Materials needs at least as many entries as layers.
        /// </summary>
        public V2DObjectList GetPreviewV2DObjects()
        {
            V2DObjectList list = new V2DObjectList();
            double oldThickness = this.Thickness;
            double w = 2.0 / oldThickness;
            int delta = 0;
            double y = 1.0;
            double thickness = 0.0;
            foreach (BaseLayer layer in this.layers)
            {
                thickness = layer.Width * w;
                Poly2 poly = new Poly2();
                poly.Points.Add(new Vector2(-1.0,        y));
                int id= poly.Points.Add(new Vector2(-1.0, y - thickness));
                poly.Points.Add(new Vector2(1.0, y - thickness));
                int iz = poly.Points.Add(new Vector2(1.0, y));
                poly.Closed = true;
                V2DPolygon pgon = new V2DPolygon(new Poly2Ex(poly),
                    (Materials[delta]).FillStyle, LineProperties.Empty);
                int istyle = list.Add(pgon);

                // A separator is drawn under every layer except the last, using that upper layer's
                // Separator line style.
                if (delta < this.layers.Count - 1)
                {
                    V2DLine line =
                        V2DLine.CreateFromLine(
                            new Line2(-1.0, y - thickness, 1.0, y - thickness),
                            layer.Separator, V2DObjectBehaviorFlags.ReshapeHandlesVisible
                                | V2DObjectBehaviorFlags.VertexHandlesVisible);
                    int ids = list.Add(line);
                }
                delta++;
                y -= thickness;
            }
            // Green is used only for the two vertical frame edges at x = -1 and x = 1, which reach
            // 0.1 past the band at each end; the top and bottom edges use the default line.
            LineProperties lp2 = new LineProperties(LineStyle.Solid);
            lp2.PenStyle = PenStyle.Green;
            V2DLine line4 = V2DLine.CreateFromLine
                (new Line2(-1.0, 1.0, 1.0, 1.0), LineProperties.Default
                        , V2DObjectBehaviorFlags.ReshapeHandlesVisible
                            | V2DObjectBehaviorFlags.VertexHandlesVisible);
            list.Add(line4);
            line4 = V2DLine.CreateFromLine
                (new Line2(-1.0, -1.0, 1.0, -1.0), LineProperties.Default
                        , V2DObjectBehaviorFlags.ReshapeHandlesVisible
                            | V2DObjectBehaviorFlags.VertexHandlesVisible);
            int id4 = list.Add(line4);
            line4 = V2DLine.CreateFromLine
                    (new Line2(-1.0, -1.1, -1.0, 1.1), lp2
                            , V2DObjectBehaviorFlags.ReshapeHandlesVisible
                                | V2DObjectBehaviorFlags.VertexHandlesVisible);
            int id5 = list.Add(line4);
            line4 = V2DLine.CreateFromLine
                    (new Line2(1.0, -1.1, 1.0, 1.1), lp2
                            , V2DObjectBehaviorFlags.ReshapeHandlesVisible
                                | V2DObjectBehaviorFlags.VertexHandlesVisible);
            int id6 = list.Add(line4);
            return list;
        }

        /// <summary>
        /// Uses parentWallType instead of the inherited subtype only when this layout is for
        /// BaseWall, its parent is a BaseWall and parentWallType is in the enum range; every other
        /// case uses subType.
        /// </summary>
        public override string GetCategoryName(CyConfigCategoryType type)
        {
            if (this.BaseObjectType == typeof(BaseWall))
            {
                if (base.Parent != null)
                {
                    if (base.Parent is BaseWall && 
                        parentWallType >= 0 &&
                        parentWallType <= Enum.GetValues(typeof(WallType)).GetUpperBound(0))
                    {
                        return GlobalConfig.GetCategoryName(type, this.type, parentWallType, this);
                    }
                }
            }
            return GlobalConfig.GetCategoryName(type, this.type, subType, this);
        }

        /// <summary>
        /// Copying onto itself returns at once. Otherwise the base values are copied first, then
        /// this layer list's values go into the destination's own list object, not a shared
        /// reference.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (object.ReferenceEquals(destination, this))
            {
                return;
            }

            BaseLayoutProperties t = (BaseLayoutProperties)destination;
            if (t == null)
            {
                throw new ArgumentException("destination paramter type must be LayoutProperties", "destination");
            }

            base.CopyValuesTo(destination);

            this.layers.CopyValuesTo(t.layers);
        }
		#region ICyDialogPageProvider Members

		/// <summary>
		/// Adds no pages itself; it only raises the adding and added events so subscribers can add
		/// pages, and always reports success.
		/// </summary>
		public virtual bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

			base.FireAddingDialogPages(eventArgs);

			base.FireAddedDialogPages(eventArgs);

			return true;
		}

		#endregion
		#region ICyDialogDefaultsProvider Members

		/// <summary>
		/// First tries a custom layout file named in the "CustomFileName" option: if it resolves to
		/// an existing file with a matching loader, that layout replaces everything and the method
		/// returns true. Otherwise layers are read from indexed options starting at 0 until no
		/// "LoadBearingState" option exists for the next index. Returns false, and keeps the
		/// current layers, when there is no category or not even index 0 is present.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
            bool rval = true;

            BaseLayerList tempLayers = new BaseLayerList();
            System.Collections.Generic.List<AECMaterial> tempMaterials = new System.Collections.Generic.List<AECMaterial>();

            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category != null)
            {
                // Check for a filename
                CyConfigOption o1 = category.Options["CustomFileName"] as CyConfigOption;
                if (o1 != null && o1.ValueType == CyConfigValueType.File)
                {
                    if (o1.Value != null)
                    {
                        string filename = (string)o1.Value;
                        string absPath = null;
                        ILayoutLoader loader = null;
                        IORegister reg =
                            IOManager.IORegistry[AECManager.CustomLayoutFileTypeID] as IORegister;
                        if (reg != null)
                        {
                            absPath = reg.DefaultPaths.GetAbsolutePath(filename);
                            loader = reg.FindLoaderByExtension(absPath) as ILayoutLoader;
                        }
                        if (!string.IsNullOrEmpty(absPath))
                        {
                            if (File.Exists(absPath) && loader != null)
                            {
                                this.CopyValuesFrom(loader.Load(absPath));
                                return true;
                            }
                        }
                    }
                }
                WallType t = WallType.Outer;
                if (this.type == typeof(BaseWall) ||
                    this.type == typeof(BaseBearer) ||
                    this.type == typeof(DivideRoomWall))
                {
                    t = (WallType)parentWallType;
                }
                if ((int)t < 0 || (int)t > Enum.GetValues(typeof(WallType)).GetUpperBound(0))
                {
                    t = WallType.Outer;
                }
                int layerIndex = 0;
                bool moreLayers = true;
                while (moreLayers)
                {
                    // lx is always created, so the fallbacks below always take lx's values: for
                    // BaseWall the current layer at the same index when there is one, otherwise a
                    // default-constructed layer.
                    BaseLayer layer, lx = new BaseLayer();
                    layer = new BaseLayer();
                    if (this.type == typeof(BaseWall))
                    {
                        if (layerIndex < this.layers.Count)
                        {
                            lx.CopyValuesFrom(this.layers[layerIndex]);
                        }
                    }
                    CyConfigOption o = category.Options[string.Concat("LoadBearingState",
                        CyConfig.DefaultPrefixIndexSeparator, layerIndex)] as CyConfigOption;
                    // The missing load-bearing option is what ends the layer list; an earlier
                    // layer with other options missing still counts and uses the fallbacks.
                    if (o == null)
                    {
                        if (layerIndex == 0)
                        {
                            rval = false;
                        }
                        moreLayers = false;
                        break;
                    }
                    else
                    {
                        if (o.Value != null)
                        {
                            layer.LoadBearing = (bool)o.Value;
                        }
                        else
                        {
                            layer.LoadBearing = (lx != null) ? lx.LoadBearing : false;
                        }
                    }

                    o = category.Options[string.Concat("Name",
                        CyConfig.DefaultPrefixIndexSeparator, layerIndex)] as CyConfigOption;
                    if (o != null)
                    {
                        if (o.Value != null)
                        {
                            layer.Name = (string)o.Value;
                        }
                        else
                        {
                            layer.Name = (lx != null) ? lx.Name : ResourceHelper.GetString("CyAEC.Common.WallFootLayerName1");
                        }
                    }
                    else
                    {
                        layer.Name = (lx != null) ? lx.Name : ResourceHelper.GetString("CyAEC.Common.WallFootLayerName1");
                    }

                    o = category.Options[string.Concat("Width",
                        CyConfig.DefaultPrefixIndexSeparator, layerIndex)] as CyConfigOption;
                    if (o != null && o.Value != null)
                    {
                        layer.Width = (double)o.Value;
                    }
                    else
                    {
                        layer.Width = (lx != null) ? lx.Width : 0.365;
                    }
                    // PrefixIndex tells the separator's own ReadDefaults which layer's indexed
                    // options to read.
                    eventArgs.PrefixIndex = layerIndex;
                    bool rv = layer.Separator.ReadDefaults(eventArgs);

                    // Materials are collected beside the layers and replace the existing list
                    // together with them, so the two stay aligned.
                    AECMaterial mat = AECManager.UserMaterials[this.UniqueTypeDescription, this.BaseObjectSubType, layerIndex];

                    // With no stored user material for this type, subtype and index, a new default
                    // "CyMaterial" material is used so every read layer has one.
                    if (mat == null)
                    {
                        mat = AECManager.MaterialDatabase.CreateMaterial(
                            AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial"), false, true);
                    }

                    if (moreLayers)
                    {
                        tempMaterials.Add(mat);
                        int item = tempLayers.Add(layer);
                    }

                    layerIndex++;
                }
            }
            else
            {
                rval = false;
            }
            // The current layers and materials are replaced only when at least one layer was read;
            // materials are disposed and rebuilt in the same order as the layers.
            if (rval)
            {
                this.layers.Clear();
                this.layers.AddRange(tempLayers);
                DisposeAndClearMaterials();
                foreach (AECMaterial m in tempMaterials)
                {
                    this.Materials.Add(m);
                }
            }

            // Tops up Materials when it has fewer entries than layers, for example after a failed
            // read; CreateDefaultMaterials only appends for the missing indexes.
            if (Materials.Count < Layers.Count)
            {
				CreateDefaultMaterials();
            }
			
			return rval;
		}

		/// <summary>
		/// Rewrites the category from scratch, so options for layers that have since been removed
		/// do not remain. Each layer's material goes into UserMaterials under the sub type.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;

            if (category == null)
			{
				return false;
			}

            // clear all options
            category.Options.Clear();

            CyConfigOption o = null;
            for (int i = 0; i < this.layers.Count; i++)
            {
                // Keys use the same prefix, separator and index format that ReadDefaults looks up,
                // so writing indexes 0 to Count - 1 with no gaps lets the reader find the layer
                // count again.
                o = category.Options["LoadBearingState" + CyConfig.DefaultPrefixIndexSeparator + i, true] as CyConfigOption;
                if (o != null)
                {
                    o.Value = this.layers[i].LoadBearing;
                }
                o = category.Options["Name" + CyConfig.DefaultPrefixIndexSeparator + i, true] as CyConfigOption;
                if (o != null)
                {
                    o.Value = this.layers[i].Name;
                }
                o = category.Options["Width" + CyConfig.DefaultPrefixIndexSeparator + i, true] as CyConfigOption;
                if (o != null)
                {
                    o.Value = this.layers[i].Width;
                }
                eventArgs.PrefixIndex = i;
                // PrefixIndex makes the separator write its options under this layer's index.
                bool rv = this.layers[i].Separator.WriteDefaults(eventArgs);

                if (parentWallType >= 0 &&
                    parentWallType <= Enum.GetValues(typeof(WallType)).GetUpperBound(0))
                {
                    AECManager.UserMaterials.Add(new AECMaterialContainerElement(
                        this.UniqueTypeDescription, this.BaseObjectSubType,
                        i, this.Materials[i] as AECMaterial));
                }
                else
                {
                    AECManager.UserMaterials.Add(new AECMaterialContainerElement(
                        this.UniqueTypeDescription, this.BaseObjectSubType,
                        i, this.Materials[i] as AECMaterial));
                }
            }
            // User materials are written before the configuration changes are persisted; the
            // result returned is only that of PersistChanges.
            AECManager.UserMaterials.Write();
			return category.Configuration.PersistChanges();
		}

		#endregion
		#region ICyDialogPresetProvider Members

		/// <summary>
		/// Does nothing when Version.IsEnev is set. Otherwise resets to freshly built defaults for
		/// this type and subtype, with default materials, then overlays any saved defaults from the
		/// Default category. If ReadDefaults finds nothing, the built defaults stay.
		/// </summary>
		public void InitPresetData()
		{
            if (Brivelin.CyCore.Application.Version.IsEnev)
            {
                return;
            }

            DisposeAndClearMaterials();

            this.CopyValuesFrom(new BaseLayoutProperties(this.BaseObjectType, this.BaseObjectSubType, true));
            CyDialogDefaultsEventArgs eventArgs = new CyDialogDefaultsEventArgs();
            eventArgs.ConfigCategory = GlobalConfig.Categories[GetCategoryName(CyConfigCategoryType.Default)];
            bool rv = ReadDefaults(eventArgs);
            this.FireUpdateDialog(null);
		}

        /// <summary>
        /// Returns true with no change when Version.IsEnev is set. Returns false when no register
        /// exists for the layout file type, the dialog is cancelled or the chosen loader is not an
        /// ILayoutLoader; otherwise copies the loaded layout in and refreshes the dialog.
        /// </summary>
        public bool LoadPresetData()
        {
            if (Brivelin.CyCore.Application.Version.IsEnev)
            {
                return true;
            }

            IORegister reg =
               IOManager.IORegistry[AECManager.CustomLayoutFileTypeID] as IORegister;
            if (reg == null)
            {
                return false;
            }

            CyOpenFileDialog presetOpenDlg = new CyOpenFileDialog(AECManager.CustomLayoutFileTypeID,
                reg.Loaders);
            presetOpenDlg.InitialFolder = new FileSystemFolder(reg.DefaultPaths.GetDefaultPath());
            DialogResult result = presetOpenDlg.ShowDialog();
            if (DialogResult.OK == result)
            {
                ILayoutLoader reader = presetOpenDlg.ChosenLoader as ILayoutLoader;
                if (reader == null)
                {
                    return false;
                }

                BaseLayoutProperties clp = reader.Load(presetOpenDlg.ChosenFile);

                this.CopyValuesFrom(clp);

                this.FireUpdateDialog(null);

                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns true without saving when Version.IsEnev is set, false on a missing register, a
        /// cancelled dialog or a chosen writer that is not an ILayoutWriter; otherwise returns the
        /// writer's result.
        /// </summary>
        public bool SavePresetData()
        {
            if (Brivelin.CyCore.Application.Version.IsEnev)
            {
                return true;
            }

            IORegister reg =
               IOManager.IORegistry[AECManager.CustomLayoutFileTypeID] as IORegister;
            if (reg == null)
            {
                return false;
            }

            CySaveFileDialog presetSaveDlg = new CySaveFileDialog(
                AECManager.CustomLayoutFileTypeID, reg.Writers);
            presetSaveDlg.InitialFolder = new FileSystemFolder(reg.DefaultPaths.GetDefaultPath());
            DialogResult result = presetSaveDlg.ShowDialog();
            if (DialogResult.OK == result)
            {
                ILayoutWriter writer = presetSaveDlg.ChosenWriter as ILayoutWriter;
                if (writer == null)
                {
                    return false;
                }
                return writer.Write(this, presetSaveDlg.ChosenFile);
            }
            return false;
        }

		#endregion

        /// <summary>
        /// Clone goes through the copy constructor, so the clone gets its own layer list object.
        /// </summary>
        public override object Clone()
        {
        	return new BaseLayoutProperties(this);
        }

        /// <summary>
        /// Stores the layers under "layers", the key the deserialization constructor reads back;
        /// the two names must match.
        /// </summary>
        [SecurityPermissionAttribute(SecurityAction.Demand, Flags=SecurityPermissionFlag.SerializationFormatter)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData (info, context);
            info.AddValue("layers", this.layers);
		}

        /// <summary>
        /// Runs once the object graph is complete and reattaches every layer to this instance as
        /// its parent.
        /// </summary>
        public override void OnDeserialization(object sender)
        {
            base.OnDeserialization(sender);
            this.layers.SetParent(this);
        }

        #endregion
		#region Properties

        // this is no clone (to save some memory)
        public BaseLayerList Layers
        {
            get
            {
                return this.layers;
            }
            // Replacing the list does not touch Materials, so the caller must keep one material
            // per layer.
            set
            {
                this.layers = value;
            }
        }

        /// <summary>
        /// Summed on every read, so it is always current and is 0 for an empty list.
        /// </summary>
        public double Thickness
        {
            get
            {
                double th = 0;
                foreach (BaseLayer layer in this.layers)
                {
                    th += layer.Width;
                }
                return th;
            }
        }

        /// <summary>
        /// Sums widths from the last layer backward and stops at the first layer that is not
        /// load-bearing. Example: [not bearing 0.1, bearing 0.2, bearing 0.05] gives 0.25; if the
        /// last layer is not bearing the result is 0.
        /// </summary>
        public double BearingDepth
        {
            get
            {
                double db = 0.0;
                for (int i = this.Layers.Count - 1; i >= 0 ; i--)
                {
                    if (!this.Layers[i].LoadBearing)
                    {
                        break;
                    }
                    db += this.Layers[i].Width;
                }
                return db;
            }
        }

        /// <summary>
        /// The setter does no range check; readers such as GetCategoryName and WriteDefaults check
        /// the range before using it.
        /// </summary>
        public int ParentWallType
        {
            get
            {
                return this.parentWallType;
            }
            set
            {
                this.parentWallType = value;
            }
        }
        #endregion

        /// <summary>
        /// Only appends materials for layer indexes at or beyond the current Materials count, so
        /// existing materials are kept. Example: a floor with two layers and no materials gets the
        /// "CyMaterial3" default for layer 0 and "CyMaterial4" for layer 1.
        /// </summary>
        public override void CreateDefaultMaterials()
        {
            for (int i = 0; i < this.layers.Count; i++)
            {
                if (this.Materials.Count <= i)
                {
                    AECMaterial mat;
                    if (this.BaseObjectType == typeof(BaseWall))
                    {
                        mat = AECManager.MaterialDatabase.CreateMaterial(
                            AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial1"), false, true);
                    }
                    else if (this.BaseObjectType == typeof(BaseCeiling))
                    {
                        mat = AECManager.MaterialDatabase.CreateMaterial(
                            AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial2"), false, true);
                    }
                    else if (this.BaseObjectType == typeof(BaseFloor))
                    {
                        if (i == 0)
                        {
                            mat = AECManager.MaterialDatabase.CreateMaterial(
                                AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial3"), false, true);
                        }
                        else
                        {
                            mat = AECManager.MaterialDatabase.CreateMaterial(
                                AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial4"), false, true);
                        }
                    }
                    else if (this.BaseObjectType == typeof(BaseInternalCladding))
                    {
                        mat = AECManager.MaterialDatabase.CreateMaterial(
                            AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial5"), false, true);
                    }
                    else
                    {
                        mat = AECManager.MaterialDatabase.CreateMaterial(
                            AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial"), false, true);
                    }

                    if (mat != null)
                    {
                        // Bearer materials get a transparent fill, so their layers show no fill
                        // pattern in drawings such as the preview.
                        if (this.BaseObjectType == typeof(BaseBearer))
                        {
                            mat.FillStyle.FillStyle = FillStyle.Transparent;
                        }
                        int item = this.Materials.Add(mat);
                    }
                }
            }
        }

        /// <summary>
        /// Does nothing unless a control is given and the parent is a BaseWall. Otherwise it sets
        /// the wall's related side to 1, or to the selected index when the control is a
        /// WallThicknessOptionsControl.
        /// </summary>
        public void SettingValue(PropertyInfo propertyInfo, UserControl optionsControl)
        {
            if (optionsControl == null)
            {
                return;
            }
            BaseWall wall = this.Parent as BaseWall;
            if (wall == null)
            {
                return;
            }
            // wall side related to wall axis
            wall.Props.RelatedWallSide = 1;
            WallThicknessOptionsControl woc = optionsControl as WallThicknessOptionsControl;
            if (woc != null)
            {
                wall.Props.RelatedWallSide = woc.SelectedIndex;
            }
            
        }
        /// <summary>
        /// Pushes this layout's summed Thickness into the parent wall's properties, but only when
        /// the control is a WallThicknessOptionsControl and the parent is a BaseWall.
        /// </summary>
        public void SetValue(PropertyInfo propertyInfo, UserControl optionsControl)
        {
            if (optionsControl == null)
            {
                return;
            }

            BaseWall wall = this.Parent as BaseWall;
            if (wall == null)
            {
                return;
            }

            if (optionsControl is WallThicknessOptionsControl)
            {
                wall.Props.Thickness = this.Thickness;
            }
        }
	}

    /// <summary>
    /// Carries the total thickness at the moment the event was raised; every raise site in the
    /// layout class passes the sum of the layer widths.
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
                return this.thickness;
            }
            set
            {
                this.thickness = value;
            }
        }
    }
}
