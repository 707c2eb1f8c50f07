/*
 * Holds the data of a U-value section: drawing style, arrow dimensions, label texts, layer list,
 * surface resistances, Fx selection and the computed U-value, along with the layer type
 * UValueSectionLayer. Element code fills LayerList, Rsi, Rse and the Fx fields and then calls
 * CalcUValue, which passes the layers to an external calculation object and stores the result in
 * UValue. GetArrowPolyLocationZero builds the element's outline from offs, len1, len2, w1 and w2,
 * and the Fx helpers look up the entry whose combo index matches FxTypeIndex. Copying writes into
 * the destination's existing line, fill and layer objects. Deserialization reads groups of keys
 * separately, so a missing group keeps its defaults.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Materials;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyGUI.Drawing;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
#region UValueSectionLayer

    /// <summary>
    /// One layer of the section: a material and its thickness. The layer keeps its own material
    /// object instead of referencing the caller's.
    /// </summary>
    [Serializable]
    public class UValueSectionLayer : ICopyable<UValueSectionLayer>, ICloneable, ISerializable
    {
        private AECMaterial material;
        private double thickness;
        
        #region Constructor, Destructor

        public UValueSectionLayer()
        {
            thickness = 0.300; // m
        }


        public UValueSectionLayer(AECMaterial material, double thickness)
        {
            // Cloning keeps this layer's material separate from the one the caller passed in.
            this.material = material.Clone() as AECMaterial;
            this.thickness = thickness;
        }


        public UValueSectionLayer(UValueSectionLayer source)
        {
            // A new instance has no material yet, so CopyValuesTo clones the source material into
            // it.
            source.CopyValuesTo(this);
        }


        /// <summary>
        /// Serialisierungskonstruktor
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected UValueSectionLayer(SerializationInfo info, StreamingContext context)
        {
            // These keys match GetObjectData below.
            this.material = (AECMaterial)info.GetValue("material", typeof(AECMaterial));
            this.thickness = (double)info.GetValue("thickness", typeof(double));
        }

        #endregion

        public AECMaterial Material
        {
            // Read-only; the material changes only through the constructors and the copy methods.
            get { return material; }
        }


        public double Thickness
        {
            get { return thickness; }
            set { thickness = value; }
        }


        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("material", material);
            info.AddValue("thickness", thickness);
        }


        public object Clone()
        {
            // Cloning goes through the copy constructor, so the clone receives its own copy of the
            // material.
            return new UValueSectionLayer(this);
        }


        public void CopyValuesFrom(UValueSectionLayer source)
        {
            // Delegates to CopyValuesTo on the source with this as the destination.
            source.CopyValuesTo(this);
        }
        
        
        public void CopyValuesTo(UValueSectionLayer des)
        {
            // If the destination already has a material, that instance is updated in place, so
            // existing references to it see the new values. Otherwise the source material is
            // cloned.
            if (des.material == null)
                des.material = material.Clone() as AECMaterial;
            else
                des.material.CopyValuesFrom(material);

            des.thickness = thickness;
        }
    }

#endregion


#region UValueSectionProperties
    
    /// <summary>
    /// Properties for a U-value section element: drawing style, arrow geometry, label texts, layers
    /// and the inputs and result of the U-value calculation.
    /// </summary>
    [Serializable]
    public class UValueSectionProperties : AECProperties, ICloneable, ISerializable, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        private Filled2DType filled2DType;
        private LineProperties lineProps;
        private FillProperties fillProps;
        /// <summary>
        /// Replaced only during deserialization. LayerList has no setter, so callers change the
        /// content by clearing and adding.
        /// </summary>
        private BaseList<UValueSectionLayer> layerList = new BaseList<UValueSectionLayer>();
        private double rsi;
        private double rse;
        private bool isFreeUValue;
        private double uValue;
        private double uValueLenght = 1.00;
        private int fxTypeIndex = 1;                     // 0 -> Constant Fx, 1 -> Def. Fx, n = Id from List + 1 
        /// <summary>
        /// Read by the element's Calc as a list position in Fxlist, and compared with FxValue there
        /// to decide whether to keep the saved choice.
        /// </summary>
        private int savFxTypeIndex = 1;
        private double fxValue = 1.00;

        // Pfeil
        double offs = 0.040;
        /// <summary>
        /// Outline dimensions used by GetArrowPolyLocationZero: offs extends the tail behind the
        /// start point, len1 is the short-form shaft length, len2 is the head length, w1 is the
        /// half width of the shaft, and w2 is the extra half width of the head.
        /// </summary>
        double len1 = 0.050;
        double len2 = 0.150;
        double w1 = 0.050;
        double w2 = 0.025;
        string lettering = "1.000"; // U Wert
        string lettering2 = "A1"; // Auto numbering number

        #region Constructor, Destructor

        /// <summary>
        /// No materials are created here; ReadDefaults creates the default material when none
        /// exist.
        /// </summary>
        public UValueSectionProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            filled2DType = Filled2DType.None;
            lineProps = new LineProperties();
            fillProps = new FillProperties();
        }

        public UValueSectionProperties(UValueSectionProperties source)
            : base(source)
        {
            // Fresh line and fill objects are needed first, because CopyDataNowTo copies into the
            // destination's existing instances.
            lineProps = new LineProperties();
            fillProps = new FillProperties();
            source.CopyDataNowTo(this);
        }
        
        /// <summary>
        /// Serialisierungskonstruktor
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected UValueSectionProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Each key group is read in its own try block, so a stream missing one group still
            // loads the others. This group falls back to no filling and new line and fill
            // properties.
            try
            {
                filled2DType = (Filled2DType)info.GetValue("filled2DType", typeof(Filled2DType));
                lineProps = (LineProperties)info.GetValue("lineProps", typeof(LineProperties));
                fillProps = (FillProperties)info.GetValue("fillProps", typeof(FillProperties));
            }
            catch
            {
                filled2DType = Filled2DType.None;
                lineProps = new LineProperties();
                fillProps = new FillProperties();
            }

            // An empty catch keeps the field initializer values. Keys read before the failure
            // remain set: if Len2 is missing, offs and len1 come from the stream, while len2, w1
            // and w2 stay 0.150, 0.050 and 0.025.
            try
            {
                this.offs = (double)info.GetValue("Offs", typeof(double));
                this.len1 = (double)info.GetValue("Len1", typeof(double));
                this.len2 = (double)info.GetValue("Len2", typeof(double));
                this.w1 = (double)info.GetValue("W1", typeof(double));
                this.w2 = (double)info.GetValue("W2", typeof(double));
            }
            catch
            {
            }

            // If this group fails, layerList keeps the empty list from its initializer, and any of
            // rsi, rse and uValue not yet read stay 0.
            try
            {
                this.layerList = (BaseList<UValueSectionLayer>)info.GetValue("LayerList", typeof(BaseList<UValueSectionLayer>));
                this.rsi = (double)info.GetValue("Rsi", typeof(double));
                this.rse = (double)info.GetValue("Rse", typeof(double));
                this.uValue = (double)info.GetValue("UValue", typeof(double));
            }
            catch
            {
            }

            try
            {
                this.uValueLenght = (double)info.GetValue("UValueLenght", typeof(double));
                this.lettering = (String)info.GetValue("Lettering", typeof(string));
            }
            catch
            {
                this.uValueLenght = 1.00;
                this.lettering = "1.000"; // U Wert
            }
            
            try
            {
                this.lettering2 = (String)info.GetValue("Lettering2", typeof(string));
            }
            catch
            {
                this.lettering2 = "A1"; // Auto numbering number
            }
            
            // Missing Fx keys reset both fields to their initializer values of 1.00 and index 1.
            try
            {
                this.fxTypeIndex = (int)info.GetValue("fxTypeIndex", typeof(int));
                this.fxValue = (double)info.GetValue("fxValue", typeof(double));
            }
            catch
            {
                this.fxValue = 1.00;
                this.fxTypeIndex = 1;
            }

            try
            {
                this.isFreeUValue = (bool)info.GetValue("isFreeUValue", typeof(bool));
            }
            catch
            {
                this.isFreeUValue = false;
            }
     
            try
            {
                this.savFxTypeIndex = (int)info.GetValue("savFxTypeIndex", typeof(int));
            }
            catch
            {
                // Without a stored saved index, the current index read above (or its default of 1)
                // serves as the saved one.
                this.savFxTypeIndex = this.fxTypeIndex;
            }
        }

        #endregion

        
        #region INTERFACE: CyProperties Implementation

        #region PROPERTIES

        public Filled2DType Filled2DType
        {
            get { return filled2DType; }
            set { filled2DType = value; }
        }


        public LineProperties LineProps
        {
            get { return lineProps; }
            set { lineProps = value; }
        }

        
        public FillProperties FillProps
        {
            get { return fillProps; }
            set { fillProps = value; }
        }

  
        public BaseList<UValueSectionLayer> LayerList
        {
            get { return layerList; }
        }

        public double Rsi
        {
            get { return rsi; }
            set { rsi = value; }
        }

        public double Rse
        {
            get { return rse; }
            set { rse = value; }
        }

        public bool IsFreeUValue
        {
            get { return isFreeUValue; }
            set { isFreeUValue = value; }
        }

        public double UValue
        {
            get { return uValue; }
            set { uValue = value; }
        }

        public double UValueLenght
        {
            get { return uValueLenght; }
            set { uValueLenght = value; }
        }

        public int FxTypeIndex
        {
            get { return fxTypeIndex; }
            set { fxTypeIndex = value; }
        }

        public int SavFxTypeIndex
        {
            get { return savFxTypeIndex; }
            set { savFxTypeIndex = value; }
        }

        public double FxValue
        {
            get { return fxValue; }
            set { fxValue = value; }
        }

        public double Offs
        {
            get { return this.offs; }
            set { this.offs = value; }
        }

        public double Len1
        {
            get { return this.len1; }
            set { this.len1 = value; }
        }

        public double Len2
        {
            get { return this.len2; }
            set { this.len2 = value; }
        }

        public double W1
        {
            get { return this.w1; }
            set { this.w1 = value; }
        }

        public double W2
        {
            get { return this.w2; }
            set { this.w2 = value; }
        }

        public string Lettering
        {
            get {return this.lettering; }
            set { this.lettering = value; }
        }

        public string Lettering2
        {
            get { return this.lettering2; }
            set { this.lettering2 = value; }
        }
        #endregion

        #region CyPropertiesMethoden

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            // The key names written here must match the reads in the deserialization constructor.
            info.AddValue("filled2DType", filled2DType);
            info.AddValue("lineProps", lineProps);
            info.AddValue("fillProps", fillProps);

            info.AddValue("Offs", this.offs);
            info.AddValue("Len1", this.len1);
            info.AddValue("Len2", this.len2);
            info.AddValue("W1", this.w1);
            info.AddValue("W2", this.w2);

            info.AddValue("LayerList", this.layerList);
            info.AddValue("Rsi", this.rsi);
            info.AddValue("Rse", this.rse);
            info.AddValue("UValue", this.uValue);
            info.AddValue("UValueLenght", this.uValueLenght);

            info.AddValue("Lettering", this.lettering);
            info.AddValue("Lettering2", this.lettering2);

            info.AddValue("fxTypeIndex", this.fxTypeIndex);
            info.AddValue("savFxTypeIndex", this.savFxTypeIndex);
            info.AddValue("fxValue", this.fxValue);
            info.AddValue("isFreeUValue", this.isFreeUValue);
        }


        /// <summary>
        /// Erzeugt eine Kopie des UValueSectionProperties-Objektes
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            // Cloning goes through the copy constructor, which copies the base data and then
            // CopyDataNowTo.
            return new UValueSectionProperties(this);
        }


        public override void CreateDefaultMaterials()
        {
            // Existing materials are disposed for display and removed before one default material
            // is added.
            if (Materials != null)
            {
                if (Materials.Count > 0)
                {
                    Materials.DisposeVisuMaterials();
                    Materials.Clear();
                }
            }
            AECMaterial aecMaterial;
            // The default material is looked up by the name registered for "CyMaterial"; if
            // creation returns null, the list stays empty.
            aecMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("CyMaterial"), false, true);
            if (aecMaterial != null)
            {
                int matIndex = Materials.Add(aecMaterial);
            }
        }


        private void CopyDataNowTo(UValueSectionProperties destination)
        {
            destination.filled2DType = this.filled2DType;
            // Line, fill and layer data are copied into the destination's existing objects instead
            // of sharing references; the plain values are assigned directly.
            this.lineProps.CopyValuesTo(destination.lineProps);
            this.fillProps.CopyValuesTo(destination.fillProps);

            destination.offs = offs;
            destination.len1 = len1;
            destination.len2 = len2;
            destination.w1 = w1;
            destination.w2 = w2;

            destination.layerList.CopyValuesFrom(this.layerList);
            destination.rsi = this.rsi;
            destination.rse = this.rse;
            destination.uValue = this.uValue;
            destination.uValueLenght = this.uValueLenght;
            destination.lettering = this.lettering;
            destination.lettering2 = this.lettering2;
            destination.fxValue = this.fxValue;
            destination.fxTypeIndex = this.fxTypeIndex;
            destination.savFxTypeIndex = this.savFxTypeIndex;
            destination.isFreeUValue = this.isFreeUValue;
        }


        /// <summary>
        /// Kopiert die Daten der aktuellen Eigenschaften in die Eigenschaften von destination.
        /// </summary>
        /// <param name="destination"></param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // A null destination throws, and copying onto itself returns at once.
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (destination == this)
                return;

            UValueSectionProperties destinationProperties = (UValueSectionProperties)destination;

            if (destinationProperties == null)
            {
                throw new BaseArgumentException("parameterDestination im Falsche Type, Error at function: CopyValuesTo", "destination");
            }

            // Base data is copied before the section-specific fields.
            base.CopyValuesTo(destination);
            CopyDataNowTo(destinationProperties);
        }


        public override void OnReconstructReferences()
        {
            try
            {
                base.OnReconstructReferences();
             }
            catch (System.Exception ex)
            {
                // Failures while rebuilding references are logged as Error and not rethrown.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        #endregion

        #endregion


        #region INTERFACE: ICyDialogPageProvider


        public bool AddDialogPages(CyDialogPageArgs args)
        {
            // The adding and added events are fired with the same arguments, in that order. No
            // pages are added here directly, and the method always returns true.
            AddDialogPagesEventArgs addDialogPagesEventArgs = new AddDialogPagesEventArgs(args);

            FireAddingDialogPages(addDialogPagesEventArgs);
                                               
            FireAddedDialogPages(addDialogPagesEventArgs);

            return true;
        }

        #endregion


        #region INTERFACE: ICyDialogDefaultsProvider

        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                // Returns true only when a config category was given and the line and fill
                // defaults were read. Default materials are created either way if the list is
                // empty.
                bool readDefaults = false;

                if (eventArgs.ConfigCategory != null)
                {
                    lineProps.ReadDefaults(eventArgs);
                    fillProps.ReadDefaults(eventArgs);
                    readDefaults = true;
                }


                if (Materials.Count == 0)
                    CreateDefaultMaterials();

                return readDefaults;
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }


        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            try
            {
                if (eventArgs.ConfigCategory != null)
                {
                    lineProps.WriteDefaults(eventArgs);
                    fillProps.WriteDefaults(eventArgs);
                }
                // Returns false on every path, whether or not defaults were written.
                return false;
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }


        #endregion

        public bool CalcUValue()
        {
            try
            {
                // A new calculation object is created and cleared for each call, so no layers
                // carry over between calls.
                DLL_6946.Class_UWert UValueCalculation = new DLL_6946.Class_UWert();
                UValueCalculation.Clear();

                // Rs und Rsi Übergeben
                UValueCalculation.VB_Class_Anteil[1] = 100f;
                // The resistances are passed as float, so they lose precision compared with the
                // stored doubles.
                UValueCalculation.VB_Class_RSI      = (float) this.Rsi;
                UValueCalculation.VB_Class_RSE      = (float) this.Rse;

                // Aufbauten einer Sektion
                int layerIndex = 0;
                // Layers go into section 1 at indices starting from 1; for example, two layers
                // fill positions [1,1] and [1,2] with thickness and thermal conductivity.
                for (int i = 0; i < LayerList.Count; i++)
                {
                    layerIndex++;

                    // Dicke und Lambda der Materialien übergeben
                    UValueCalculation.VB_Class_BT_Dicke[1, layerIndex]  = (float)LayerList[i].Thickness;
                    UValueCalculation.VB_Class_BT_Lambda[1, layerIndex] = (float)LayerList[i].Material.ThermalConductivity;
                }

                // Berechnung 
                // nach DIN EN ISO 6946:2008-04
                UValueCalculation.UWert_Berechnen();

                // The result is stored only on success. On an exception, UValue keeps its previous
                // value and false is returned.
                this.UValue = UValueCalculation.VB_UWert;

                return true;
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }

        }

        public void SetLettering2(int num)
        {
            // For example, SetLettering2(3) sets the text to "N3".
            lettering2 = "N" + num.ToString(); 
        }

        public double GetFx()
        {
            // Returns 1.00 when no Fxlist entry has a combo index equal to FxTypeIndex.
            double fx = 1.00;

            BoundaryFxEntry fxEntry = PsiTherm.L.Fxlist.Find(delegate(BoundaryFxEntry L) { return L.ComboIndex == this.FxTypeIndex; });
            if (fxEntry != null)
            {
                // Entries with Id 0 and Id -1 use the stored FxValue; any other entry supplies its
                // own Fx.
                if(fxEntry.Id == 0)         // Const
                {
                    fx = this.FxValue;
                }
                else if(fxEntry.Id == -1)   // User Defined
                {
                    fx = this.FxValue; 
                }
                else
                {
                    fx = fxEntry.Fx;
                }
            }

            return fx;
        }

        public string GetFxName()
        {
            // Returns "Err1" when there is no matching entry or its short name is null or empty.
            string str = "Err1";

            BoundaryFxEntry fxEntry = PsiTherm.L.Fxlist.Find(delegate(BoundaryFxEntry L) { return L.ComboIndex == this.FxTypeIndex; });
            if (fxEntry != null)
            {
                if (!String.IsNullOrEmpty(fxEntry.ShortName))
                {
                    str = fxEntry.ShortName;
                }
            }
            return str;
        }

        public string GetFxLongName() 
        {
           // Returns an empty string when no entry matches FxTypeIndex.
           string name = "";
            BoundaryFxEntry fxEntry = PsiTherm.L.Fxlist.Find(delegate(BoundaryFxEntry L) { return L.ComboIndex == this.FxTypeIndex; });
            if (fxEntry != null)
            {
                name = fxEntry.LongName;
            }
            
            return name;
        }

        /// <summary>
        /// get a line polyline (Line with arrow)
        /// </summary>
        /// <param name="len"></param>
        /// <returns></returns>
        public Poly2 GetArrowPolyLocationZero(double len)
        {
            // Builds a closed seven-point outline in local coordinates with the tail at x = -offs.
            // Point 3 is always the tip, and points 0 and 6 are the tail corners; Insert2DRep
            // relies on this order.
            Poly2 arrowLocationZero = new Poly2();

            // Lines longer than 1.01 × len2 get a stretched shaft with the tip at offs + len. With
            // the defaults, len = 1 exceeds 0.1515, giving a tip at (1.04, 0) and the head base at
            // x = 0.89, with half widths 0.05 and 0.075. Shorter lines get a fixed arrow whose tip
            // sits at -0.04 + 0.05 + 0.15 = 0.16.
            if (len > 1.01 * len2)
            {
                double px = this.offs + len;
                int idBottomLeft = arrowLocationZero.Points.Add(new Vector2(-offs, -w1));
                int idBottomRight = arrowLocationZero.Points.Add(new Vector2(px - len2, -w1));
                int idCornerRightBottom = arrowLocationZero.Points.Add(new Vector2(px - len2, -w1 - w2));
                int idCornerRightTip = arrowLocationZero.Points.Add(new Vector2(px, 0));
                int idCornerRightTop = arrowLocationZero.Points.Add(new Vector2(px - len2, +w1 + w2));
                int idTopRight = arrowLocationZero.Points.Add(new Vector2(px - len2, +w1));
                int idTopLeft = arrowLocationZero.Points.Add(new Vector2(-offs, +w1));
            }
            else
            {
                int idBottomLeft = arrowLocationZero.Points.Add(new Vector2(-offs, -w1));
                int idMidBottomLeft = arrowLocationZero.Points.Add(new Vector2(-offs  + len1, -w1));
                int idCornerBottomRight = arrowLocationZero.Points.Add(new Vector2(-offs + len1, -w1 - w2));
                int idCornerTip = arrowLocationZero.Points.Add(new Vector2((-offs  + len1 + len2), 0));
                int idCornerTopRight = arrowLocationZero.Points.Add(new Vector2(-offs + len1, +w1 + w2));
                int idMidTopLeft = arrowLocationZero.Points.Add(new Vector2(-offs + len1, +w1));
                int idTopLeft = arrowLocationZero.Points.Add(new Vector2(-offs , +w1));
            }

            arrowLocationZero.Closed = true;

            return arrowLocationZero;
        }
        public double LineLenght
        {
            get 
            {
                // The shaft plus head length of the short-form arrow, which is 0.2 with the
                // defaults.
                return len1 + len2; 
            }
        }
    }
#endregion
}
