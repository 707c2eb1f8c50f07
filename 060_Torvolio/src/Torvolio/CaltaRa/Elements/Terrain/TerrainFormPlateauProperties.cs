/*
 * Holds the editable settings of a plateau terrain form (height, a Rect2 footprint, grid segment
 * count, slope, outline and hatch fill styles, combine mode and a dialog-edit flag) and moves them
 * between the dialog, configuration defaults, binary serialization and a live 3D preview. Copies
 * are made either by the copy constructor, which Clone uses, or by CopyValuesTo, which writes into
 * the destination's existing sub-objects. ReadDefaults and WriteDefaults exchange named options
 * with a configuration category. The serialization pair uses those same names plus an integer and
 * an exact rectangle entry. The preview methods build a TerrainFormPlateau from these properties
 * and put its visualization into the preview scene, but only once a host has been attached through
 * Preview3D.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.Serialization;
using Torvolio.Preview;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
    /// <summary>
    /// This class stores terrain properties for TerrainFormPlateau
    /// </summary>
    [Serializable()]
    [ClassVersion(11)]
    public class TerrainFormPlateauProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
    {
        #region constants

        private const int cDataVersion = 11;

        #endregion

        #region  data protagonists

        private double height;
        /// <summary>
        /// Footprint rectangle; it is serialized twice, as truncated integers under "Rect" and
        /// exactly under "RectF", but it is not part of the configuration defaults.
        /// </summary>
        private Rect2 bounds;
        /// <summary>
        /// Grid resolution; 11 both here and as the ReadDefaults fallback.
        /// </summary>
        private int segments;
        /// <summary>
        /// Defaults to Math.PI / 4, both in the constructor and as the ReadDefaults fallback.
        /// </summary>
        private double slope;
        /// <summary>
        /// Preview host and the object shown in it; neither is serialized, nor touched by the copy
        /// constructor or CopyValuesTo, so a copy starts without a preview.
        /// </summary>
        private TorvolioPreview preview3D;
        private TerrainFormPlateau previewObject;
        private LineProperties lineProps;
        private HatchFillProperties fillProps;
        private TerrainOp combineMode;
        /// <summary>
        /// Not serialized and not stored in the defaults, so it reads back as false after
        /// deserialization; the copy constructor and CopyValuesTo do carry it over.
        /// </summary>
        private bool editInDialog;

        #endregion


        #region constructors

        /// <summary>
        /// Default Constructor
        /// </summary>
        public TerrainFormPlateauProperties()
            : base(typeof(TerrainFormPlateau), 0)
        {
            height = 1;
            bounds = new Rect2(-3, 3, 6, 6);
            segments = 11;
            slope = Math.PI / 4;
            preview3D = null;
            previewObject = null;
            lineProps = new LineProperties(LineProperties.Default);
            fillProps = new HatchFillProperties(HatchFillProperties.Empty);
            combineMode = TerrainOp.Add;
            editInDialog = false;
        }

        /// <summary>
        /// Copy Constructor
        /// </summary>
        /// <param name="source">Properties to be copied</param>
        public TerrainFormPlateauProperties(TerrainFormPlateauProperties source)
            : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source", "Trying to initialize a 'TerrainFormPlateauProperties' object using a null reference.");
            height = source.height;
            // The rectangle and the two style objects are passed to new instances' constructors
            // rather than assigned, unlike the plain value fields.
            bounds = new Rect2(source.bounds);
            segments = source.segments;
            slope = source.slope;
            lineProps = new LineProperties(source.lineProps);
            fillProps = new HatchFillProperties(source.fillProps);
            combineMode = source.CombineMode;
            editInDialog = source.EditInDialog;
        }

        /// <summary>
        /// Deserialization constructor
        /// </summary>
        protected TerrainFormPlateauProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            height = (double)info.GetValue("Height", typeof(double));
            // The integer "Rect" entry is always read, so a stream without it makes GetValue
            // throw; a Rect2 built from it is handed to Util.Deserialize together with the exact
            // "RectF" key.
            Rectangle rect = (Rectangle)info.GetValue("Rect", typeof(Rectangle));
            bounds = Util.Deserialize(info, "RectF", new Rect2((double)rect.X, (double)rect.Y, (double)rect.Width, (double)rect.Height));
            segments = (int)info.GetValue("Segments", typeof(int));
            slope = (double)info.GetValue("Slope", typeof(double));
            lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
            combineMode = (TerrainOp)info.GetValue("CombineMode", typeof(TerrainOp));
            // Only the fill style is guarded: any failure reading it is logged and replaced by a
            // new HatchFillProperties(), while a missing Height, Segments, Slope, LineProps or
            // CombineMode still aborts deserialization.
            try
            {
                // Streams with DataVersion below 11 hold a FillProperties under "FillProps", which
                // gets wrapped in a HatchFillProperties; from 11 on, the hatch type is stored
                // directly.
                if (DataVersion < 11)
                    fillProps = new HatchFillProperties((FillProperties)info.GetValue("FillProps", typeof(FillProperties)));
                else
                    fillProps = (HatchFillProperties)info.GetValue("FillProps", typeof(HatchFillProperties));
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                fillProps = new HatchFillProperties();
            }
        }

        #endregion

        #region ICyDialogData

        /// <summary>
        /// Copies this object's values into the destination configuration object.
        /// </summary>
        /// <param name="destination">Target data configuration</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");
            // Copying onto itself is a no-op.
            if (destination == this)
                return;

            TerrainFormPlateauProperties dest = (TerrainFormPlateauProperties)destination;
            if (dest == null)
                throw new BaseArgumentException("Parameter has not type 'TerrainFormPlateauProperties'.", "destination");

            base.CopyValuesTo(destination);

            dest.height = height;
            // Rectangle, line and fill values are written into the destination's existing objects,
            // so references already obtained from its Rect, LineProps or FillProps see the new
            // values.
            bounds.CopyValuesTo(dest.bounds);
            dest.segments = segments;
            dest.slope = slope;
            lineProps.CopyValuesTo(dest.lineProps);
            fillProps.CopyValuesTo(dest.fillProps);
            dest.combineMode = combineMode;
            dest.editInDialog = editInDialog;
        }

        #endregion

        #region ICyDialogPageProvider Members

        public bool AddDialogPages(CyDialogPageArgs args)
        {
            // No pages are added here; the same event arguments go to both the adding and the
            // added event so handlers on either can add pages, and the method always returns true.
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

            FireAddingDialogPages(eventArgs);

            FireAddedDialogPages(eventArgs);

            return true;
        }
        #endregion

        #region ICyDialogDefaultsProvider Members

        /// <summary>
        /// Reads its default values from a configuration file.
        /// </summary>
        /// <param name="eventArgs">event arguments for the operation.</param>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            bool result = true;
            CyConfigCategory cat = eventArgs.ConfigCategory;
            // With no configuration category nothing changes and false is returned; otherwise each
            // missing or null option falls back to the default-constructor value, e.g. no
            // "Segments" option sets segments back to 11.
            if (cat != null)
            {
                // The unboxing casts need the stored value to have exactly that type; an int
                // stored under "Height" would throw InvalidCastException.
                CyConfigOption opt = cat.Options["Height"];
                if (opt != null && opt.Value != null)
                    height = (double)opt.Value;
                else
                    height = 1;

                opt = cat.Options["Segments"];
                if (opt != null && opt.Value != null)
                    segments = (int)opt.Value;
                else
                    segments = 11;

                opt = cat.Options["Slope"];
                if (opt != null && opt.Value != null)
                    slope = (double)opt.Value;
                else
                    slope = Math.PI / 4;

                // Line and fill styles read their own options from the same event arguments; the
                // rectangle and EditInDialog are not read from the defaults.
                lineProps.ReadDefaults(eventArgs);

                fillProps.ReadDefaults(eventArgs);

                opt = cat.Options["CombineMode"];
                if (opt != null && opt.Value != null)
                    combineMode = (TerrainOp)opt.Value;
                else
                    combineMode = TerrainOp.Add;
            }
            else
                result = false;

            return result;
        }

        /// <summary>
        /// Writes its default values to a configuration file.
        /// </summary>
        /// <param name="eventArgs">Object containing event arguments for the operation.</param>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory cat = eventArgs.ConfigCategory;
            // Returns false without writing anything when there is no category.
            if (cat == null) return false;

            // Options are fetched with the extra true argument, and a value is only written when
            // an option comes back; the overall result is whatever PersistChanges reports.
            CyConfigOption opt = cat.Options["Height", true];
            if (opt != null)
                opt.Value = height;
            opt = cat.Options["Segments", true];
            if (opt != null)
                opt.Value = segments;
            opt = cat.Options["Slope", true];
            if (opt != null)
                opt.Value = slope;
            lineProps.WriteDefaults(eventArgs);
            fillProps.WriteDefaults(eventArgs);
            opt = cat.Options["CombineMode", true];
            if (opt != null)
                opt.Value = combineMode;

            return cat.Configuration.PersistChanges();
        }

        #endregion

        #region ICyDialogPreviewProvider Members

        public TorvolioPreview Preview3D
        {
            get { return preview3D; }
            set { preview3D = value; }
        }

        public object PreviewObject
        {
            get { return previewObject; }
        }

        public void CreatePreviewObject()
        {
            // Does nothing without an attached preview host; the preview object is created once
            // and reused, and the scene is cleared first so it shows only this object.
            if (preview3D != null)
            {
                if (previewObject == null)
                    previewObject = new TerrainFormPlateau(this);
                preview3D.Scene.ClearScene();
                preview3D.Scene.AddObject(previewObject.CreateVisualizationObject());
                preview3D.ShowAll();
            }
        }

        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            if (preview3D != null)
            {
                // A new preview object is built straight from these properties; an existing one is
                // updated through ApplyDataToObject instead.
                if (previewObject == null)
                    previewObject = new TerrainFormPlateau(this);
                else
                    previewObject.ApplyDataToObject(this, eventArgs);
                // Every change reason reaches the preview object's data, but only DataValueChanged
                // rebuilds the scene and refreshes the view.
                if (eventArgs.Reason == DialogChangeReason.DataValueChanged)
                {
                    preview3D.Scene.ClearScene();
                    preview3D.Scene.AddObject(previewObject.GetVisualizationObject());
                    preview3D.ShowAll();
                    preview3D.Refresh();
                }
            }
        }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// Clones this object
        /// </summary>
        /// <returns>cloned object</returns>
        public override object Clone()
        {
            return new TerrainFormPlateauProperties(this);
        }

        #endregion

        #region ISerializable Members

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Stamped before the base call; when reading, a DataVersion below 11 makes the
            // deserialization constructor read "FillProps" as the older FillProperties type.
            DataVersion = 11;

            base.GetObjectData(info, context);

            info.AddValue("Height", height);
            info.AddValue("Segments", segments);
            info.AddValue("Slope", slope);
            info.AddValue("LineProps", lineProps);
            info.AddValue("FillProps", fillProps);
            info.AddValue("CombineMode", combineMode);
            // The int casts truncate toward zero, so a left of -2.7 is stored as -2 and a width of
            // 5.9 as 5; "RectF" carries the exact Rect2.
            Rectangle rect = new Rectangle((int)bounds.leftBottom.x, (int)bounds.leftBottom.y, (int)bounds.Width, (int)bounds.Height);
            info.AddValue("Rect", rect);
            info.AddValue("RectF", bounds);
        }

        #endregion

        #region properties

        public double Height
        {
            get { return height; }
            set { height = value; }
        }

        public Rect2 Rect
        {
            get { return bounds; }
            // Replaces the reference, whereas CopyValuesTo writes into the existing rectangle.
            set { bounds = value; }
        }

        public int Segments
        {
            get { return segments; }
            set { segments = value; }
        }

        public double Slope
        {
            get { return slope; }
            set { slope = value; }
        }

        public LineProperties LineProps
        {
            // Read-only; callers change the line style in place, and the same holds for FillProps.
            get { return lineProps; }
        }

        public HatchFillProperties FillProps
        {
            get { return fillProps; }
        }

        public TerrainOp CombineMode
        {
            get { return combineMode; }
            set { combineMode = value; }
        }

        public bool EditInDialog
        {
            get { return editInDialog; }
            set { editInDialog = value; }
        }

        #endregion
    }
}
