/*
 * Holds the wind zone settings of a flat roof: an automatic flag, the calculation method, a solar
 * plant height, maxH, and one WindZoneItem per roof side in items. Values move between instances
 * through _Copy. _Copy is used by the copy constructor and by CopyValuesTo and CopyValuesFrom
 * after the base class has copied its own part. They are also saved and restored through matching
 * keys in GetObjectData and the deserialization constructor. GetWindZonePara derives a per-side
 * parameter from either the item's effect widths or the solar plant height, depending on the
 * method. WindZoneItem stores the widths and the local polygon of one side.
 */
using System;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa;
using System.Runtime.Serialization;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace FenviVan.MelvaTix.Elements.FlatRoof
{
	/// <summary>
	/// Properties of the flat roof wind zone.
	/// </summary>
	[Serializable()]
    public class FlatRoofWindZoneProperties : FenviVan.MelvaTix.Elements.Roof.RoofSurfaceProperties, ICyDialogPageProvider, ISerializable
    {
        #region Serialization (private)

        /// <summary>
        /// This constructor gets object data from deserialization.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected FlatRoofWindZoneProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Field initializers have already run, so a key that fails to read keeps its default,
            // as do all later keys in this block; values read before the failure stay set.
            try
            {
                this.automatic = (bool)info.GetValue("automatic", typeof(bool));
                this.maxH = (double)info.GetValue("maxH", typeof(double));
                this.items = (BaseList<WindZoneItem>)info.GetValue("items", typeof(BaseList<WindZoneItem>));
            }
            catch { }

            // The method and solar plant height are read in their own block, so a stream lacking
            // them still restores the first group and keeps eDIN1055 and 1.0.
            try
            {
                this.calcMethod = (eWindZoneCalcMethod)info.GetValue("calcMethod", typeof(eWindZoneCalcMethod));
                this.solarPlantHight = (double)info.GetValue("solarPlantHight", typeof(double));
            }
            catch { }
        }

        private static void
        _Copy(FlatRoofWindZoneProperties target, FlatRoofWindZoneProperties src)
        {
            target.automatic = src.automatic;
            target.maxH = src.maxH;
            // The target receives src.items.Clone() instead of sharing src's list; a null
            // src.items throws here.
            target.items = src.items.Clone() as BaseList<WindZoneItem>;
            target.CalcMethod = src.CalcMethod;
            target.SolarPlantHight = src.SolarPlantHight;
        }
        #endregion Serialization (private)

        /// <summary>
        /// Calculation method used for the dialog
        /// </summary>
        public eWindZoneCalcMethod
        CalcMethod
        {
            get { return calcMethod; }
            set { calcMethod = value; }
        }

        /// <summary>
        /// Gets or sets the height of the solar plant.
        /// </summary>
        public double
        SolarPlantHight
        {
            get { return solarPlantHight; }
            set { solarPlantHight = value; }
        }

        /// <summary>
        /// Item list
        /// </summary>
        public BaseList<WindZoneItem>
        Items
        {
            get { return items; }
            set { items = value; }
        }

        public double
        MaxH
        {
            get { return maxH; }
            set { maxH = value; }
        }

        /// <summary>
        /// Automatische Berechnung
        /// </summary>
        public bool
        Automatic
        {
            get { return automatic; }
            set { automatic = value; }
        }


        private eWindZoneCalcMethod calcMethod = eWindZoneCalcMethod.eDIN1055;

        private double solarPlantHight = 1.0;

        private bool automatic = true;

        private double maxH = 0.0;

        private BaseList<WindZoneItem> items = new BaseList<WindZoneItem>();


        /// <summary>
        /// Create flat roof wind properties data dialog.
        /// </summary>
        public FlatRoofWindZoneProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
        public FlatRoofWindZoneProperties(FlatRoofWindZoneProperties source)
			: base(source)
		{
            _Copy(this, source);
		}


        /// <summary>
        /// Copies the attribute values from the given engine's official properties to the receiver.
        /// </summary>
        /// <param name="destination"></param>
        public override void
        CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");
            if (destination == this)
                return;

            // As in CopyValuesFrom, a wrong type gives null here, which the check below rejects.
            FlatRoofWindZoneProperties p = destination as FlatRoofWindZoneProperties;
            if (p == null)
                throw new BaseArgumentException("Parameter has not type 'FlatRoofWindZoneProperties'.", "destination");

            // Base values are copied first, then this class's fields through _Copy.
            base.CopyValuesTo(destination);
            _Copy(p, this);
        }

        /// <summary>
        /// Copies the attribute values from the given engine's official properties to the receiver.
        /// </summary>
        /// <param name="source"></param>
        public override void
        CopyValuesFrom(CyDialogData source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");
            if (source == this)
                return;

            FlatRoofWindZoneProperties p = source as FlatRoofWindZoneProperties;
            if (p == null)
                throw new BaseArgumentException("Parameter has not type 'FlatRoofWindZoneProperties'.", "source");

            base.CopyValuesFrom(source);
            _Copy(this, p);
        }

        /// <summary>
        /// Returns a copy of the object.
        /// </summary>
        /// <returns></returns>
        public override object
        Clone()
        {
            // Goes through the copy constructor, so both the base copy and _Copy apply.
            return new FlatRoofWindZoneProperties(this);
        }



        #region ISerializable Members

        /// <summary>
        /// Write the object data to the serialization
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        /// <returns></returns>
        public override void
        GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // These keys must match those read in the deserialization constructor.
            info.AddValue("automatic", automatic);
            info.AddValue("maxH", maxH);
            info.AddValue("items", items);

            info.AddValue("calcMethod", calcMethod);
            info.AddValue("solarPlantHight", solarPlantHight);
        }

        #endregion ISerializable Members

        /// <summary>
        /// Creates the default materials, one for every wind area type.
        /// </summary>
        public override void
        CreateDefaultMaterials()
        {
            // Just in case this method called later!
            if (this.materials.Count > 0)
            {
                // Existing materials are disposed and removed so that a repeated call does not
                // append a second set.
                this.materials.DisposeVisuMaterials();
                this.materials.Clear();
            }

            // Create a material for every area type in this order.
            foreach (FenviVan.MelvaTix.Elements.Roof.RoofWindZoneElement.eAreaType type in Enum.GetValues(typeof(FenviVan.MelvaTix.Elements.Roof.RoofWindZoneElement.eAreaType)))
            {
                // Enum.GetValues yields the area types in ascending order of their values, so
                // material index n belongs to the n-th area type. The name joins "aecMatRoofWind"
                // with the enum member's name.
                String customObjectName = "aecMatRoofWind" + type.ToString();

                AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial(customObjectName, false, true) as AECMaterial;
                this.materials.Add(mat);
            }
        }

        internal void
        CreateItems(int number)
        {
            // A negative count leaves the list untouched and zero empties it. Any other count
            // replaces all existing items with new default items.
            if (number < 0)
                return;

            this.items.Clear();
            for (int n = 0; n < number; n++)
                this.items.Add(new WindZoneItem());
        }

        /// <summary>
        /// For eDIN1055, typ 4 gives EffectWidth_90 / 10 and typ 1 or 3 gives EffectWidth_0 / 10,
        /// so the default 10.0 yields 1.0. For eRuscheweyhSolar, all three types give 1.5 times
        /// solarPlantHight, which is 1.5 at the default 1.0. Any other typ or method returns 0.0.
        /// An out-of-range n makes the indexer return null, so the eDIN1055 branch then throws
        /// NullReferenceException.
        /// </summary>
        internal double
        GetWindZonePara(int typ, int n)
        {
            if (calcMethod == eWindZoneCalcMethod.eDIN1055)
            {
                switch (typ)
                {
                    case 4: return this[n].EffectWidth_90 / 10.0;
                    case 1:
                    case 3: return this[n].EffectWidth_0 / 10.0;
                }
            }
            // RUSCHWEYH
            else if (calcMethod == eWindZoneCalcMethod.eRuscheweyhSolar)
            {
                switch (typ)
                {
                    case 4: return solarPlantHight * 1.5;
                    case 1:
                    case 3: return solarPlantHight * 1.5;
                }
            }

            return 0.0;
        }

        /// <summary>
        /// The getter turns any failed lookup, such as an out-of-range index, into null. The setter
        /// does not catch, so a bad index throws.
        /// </summary>
        public WindZoneItem
        this[int index]
        {
            get
            {
                try { return this.items[index]; }
                catch { return null; }
            }
            set { this.items[index] = value; }
        }
    }

    /// <summary>
    /// Einfluss-Bereich e0, e90
    /// </summary>
    [Serializable()]
    public class WindZoneItem : ISerializable, ICloneable
    {
        /// <summary>
        /// Einfluss-Bereich e0
        /// </summary>
        public double
        EffectWidth_0
        {
            // GetWindZonePara divides this value by 10 for typ 1 and 3 under eDIN1055.
            get { return effectWidth_0; }
            set { effectWidth_0 = value; }
        }

        /// <summary>
        /// Einfluss-Bereich e90
        /// </summary>
        public double
        EffectWidth_90
        {
            get { return effectWidth_90; }
            set { effectWidth_90 = value; }
        }

        /// <summary>
        /// Width_0 and Width_90 are the entered zone widths that the preview control dimensions in
        /// manual mode.
        /// </summary>
        public double
        Width_0
        {
            get { return width_0;}
            set { width_0 = value; }
        }

        public double
        Width_90
        {
            get { return width_90; }
            set { width_90 = value; }
        }

        /// <summary>
        /// The preview reads points 0, 1 and 2 of this polygon as corners of the zone, so it needs
        /// at least three points there.
        /// </summary>
        public Poly2
        LocalCoordSys
        {
            get { return poly2;} 
            set { poly2 = value; }
        }


        /// <summary>
        /// All four widths start at 10.0.
        /// </summary>
        double effectWidth_0 = 10.0;
        double effectWidth_90 = 10.0;
        double width_0 = 10.0;
        double width_90 = 10.0;
        /// <summary>
        /// Set to an empty polygon by the default constructor, but left null by the deserialization
        /// constructor unless "localCoordSys" is read.
        /// </summary>
        Poly2 poly2;

        #region Constructor
        public
        WindZoneItem()
        {
            poly2 = new Poly2();
        }


        public
        WindZoneItem(WindZoneItem source)
        {
            // _Copy gives the target its own Poly2 built from src.poly2, or null when src has
            // none.
            _Copy(this, source);
        }
        #endregion Constructor


        #region Serialization

        internal static void
        _Copy(WindZoneItem target, WindZoneItem src)
        {
            target.effectWidth_0 = src.effectWidth_0;
            target.effectWidth_90 = src.effectWidth_90;
            target.width_0 = src.width_0;
            target.width_90 = src.width_90;

            target.poly2 = null;
            if (src.poly2 != null)
                target.poly2 = new Poly2(src.poly2);
        }

        /// <summary>
        /// This constructor gets object data from deserialization.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected WindZoneItem(SerializationInfo info, StreamingContext context)
        {
            // One block reads all five keys; a failure leaves the remaining fields at their
            // initial values, and poly2 then stays null.
            try
            {
                this.effectWidth_0 = (double)info.GetValue("effectWidth_0", typeof(double));
                this.effectWidth_90 = (double)info.GetValue("effectWidth_90", typeof(double));
                this.width_0 = (double)info.GetValue("width_0", typeof(double));
                this.width_90 = (double)info.GetValue("width_90", typeof(double));
                this.poly2 = (Poly2)info.GetValue("localCoordSys", typeof(Poly2));
            }
            catch { }
        }

        #region ISerializable Members

        /// <summary>
        /// Write the object data to the serialization
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        /// <returns></returns>
        public void
        GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("effectWidth_0", effectWidth_0);
            info.AddValue("effectWidth_90", effectWidth_90);
            info.AddValue("width_0", width_0);
            info.AddValue("width_90", width_90);
            info.AddValue("localCoordSys", poly2);
        }

        #endregion ISerializable Members
        #endregion Serialization

        #region ICloneable Members

        /// <summary>
        /// Uses the copy constructor, so the widths and a new Poly2 are taken from this item.
        /// </summary>
        public Object
        Clone()
        {
            return new WindZoneItem(this);
        }

        #endregion
    }
}
