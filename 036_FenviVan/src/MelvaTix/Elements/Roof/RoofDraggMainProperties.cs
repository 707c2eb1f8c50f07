#region Using directives

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

using System;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Windows.Forms;
#endregion

namespace FenviVan.MelvaTix.Elements.Roof
{
	/// <summary>
	/// Eigenschaften der Hauptdlg für ein Dachelement
	/// </summary>
	[Serializable]
	public class RoofDraggMainProperties : AECRoofPartialProperties,
		ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region Fields

        /// <summary>
		/// Type
		/// </summary>
        private eDraggType m_DraggType;

        /// <summary>
        /// Überstand
        /// </summary>
        private double m_Overhang = 1.0;

        /// <summary>
        /// Abstand bis Anfang
        /// </summary>
        private double m_DisToStart = 0;

        /// <summary>
        /// Abstand bis Ende
        /// </summary>
        private double m_DisToEnd = 0;

        /// <summary>
        /// ist Ziegel linke Reihe?
        /// </summary>
        private bool m_IsTileRowLeft = false;

        /// <summary>
        /// Abstand linke Reihe
        /// </summary>
        private double m_DisTileRowLeft = 0;

        /// <summary>
        /// ist Ziegel rechte Reihe?
        /// </summary>
        private bool m_IsTileRowRight = false;

        /// <summary>
        /// Abstand rechte Reihe
        /// </summary>
        private double m_DisTileRowRight = 0;

        /// <summary>
        /// Hilfsfläche bis Rechtskante der ersten Ziegelreihe
        /// </summary>
        private double m_DraggDistSide = 0.5;

        /// <summary>
        /// Hilfsfläche bis Vorderkante der ersten Ziegelreihe.
        /// </summary>
        private double m_DraggDistFront = 0.5;

        /// <summary>
        /// Wird beim Verschieben oder Rotieren eine Breiche vorgegeben?
        /// </summary>
        private bool m_IsCircaOverhang = false;

        /// <summary>
        /// Wert für m_IsCircaOverhang
        /// </summary>
        private double m_CircaOverhang = 1.0;

        /// <summary>
        /// Abstand bis erste Sparre
        /// Wird bei Insert gebraucht und auch beim Verschieben und Drehen bei Sattel.
        /// </summary>
        private double m_FirstDistance = 0.32;
        
        /// <summary>
        /// This field is not copied by Assign, not serialized and not touched by ReadDefaults or
        /// WriteDefaults. A clone, a copy made through CopyValuesTo or CopyValuesFrom, or a
        /// reloaded instance therefore starts with 0 here, not with the source's value.
        /// </summary>
        private double m_TempFirstDistance = 0;

        /// <summary>
        /// Anzahl Ziegelreihe
        /// </summary>
        private int m_CountTileRows = 0;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor.
        /// </summary>
        public RoofDraggMainProperties()
      : base(typeof(BaseRoofDragg), 0, false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RoofDraggMainProperties"/> class.
        /// </summary>
        /// <param name="source">The source.</param>
        public RoofDraggMainProperties(RoofDraggMainProperties source) : base(source)
        {
            // The base constructor copies the inherited state. Assign adds only this class's
            // fields, and TempFirstDistance is left out.
            RoofDraggMainProperties.Assign(this, source);
        }

        /// <summary>
        /// Constructor for serialization.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected RoofDraggMainProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // Each key read here must match a name written in GetObjectData. GetValue throws a
            // SerializationException when a key is absent, so adding a field means older saved
            // streams can no longer be read unless the read is guarded.
            this.m_DraggType = (eDraggType)info.GetValue("DraggType", typeof(eDraggType));
            this.m_Overhang = (double)info.GetValue("Overhang", typeof(double));
            this.m_DisToStart = (double)info.GetValue("DisToStart", typeof(double));
            this.m_DisToEnd = (double)info.GetValue("DisToEnd", typeof(double));
            this.m_IsTileRowLeft = (bool)info.GetValue("IsTileRowLeft", typeof(bool));
            this.m_DisTileRowLeft = (double)info.GetValue("DisTileRowLeft", typeof(double));
            this.m_IsTileRowRight = (bool)info.GetValue("IsTileRowRight", typeof(bool));
            this.m_DisTileRowRight = (double)info.GetValue("DisTileRowRight", typeof(double));
            this.m_DraggDistSide = (double)info.GetValue("DraggDistSide", typeof(double));
            this.m_DraggDistFront = (double)info.GetValue("DraggDistFront", typeof(double));
            this.m_IsCircaOverhang = (bool)info.GetValue("IsCircaOverhang", typeof(bool));
            this.m_CircaOverhang = (double)info.GetValue("CircaOverhang", typeof(double));
            this.m_FirstDistance = (double)info.GetValue("FirstDistance", typeof(double));
            this.m_CountTileRows = (int)info.GetValue("CountTileRows", typeof(int));
        }

        /// <summary>
        /// Assigns the specified properties.
        /// </summary>
        /// <param name="a">a.</param>
        /// <param name="b">The b.</param>
        private static void Assign(RoofDraggMainProperties a, RoofDraggMainProperties b)
        {
            // This is a field by field copy. All members are value types or enums, so the two
            // instances share no state afterwards. A new field must be added here and to both
            // serialization methods.
            a.m_DraggType = b.m_DraggType;
            a.m_Overhang = b.m_Overhang;
            a.m_DisToStart = b.m_DisToStart;
            a.m_DisToEnd = b.m_DisToEnd;
            a.m_IsTileRowLeft = b.m_IsTileRowLeft;
            a.m_DisTileRowLeft = b.m_DisTileRowLeft;
            a.m_IsTileRowRight = b.m_IsTileRowRight;
            a.m_DisTileRowRight = b.m_DisTileRowRight;
            a.m_DraggDistSide = b.m_DraggDistSide;
            a.m_DraggDistFront = b.m_DraggDistFront;
            a.m_IsCircaOverhang = b.m_IsCircaOverhang;
            a.m_CircaOverhang = b.m_CircaOverhang;
            a.m_FirstDistance = b.m_FirstDistance;
            a.m_CountTileRows = b.m_CountTileRows;
        } // Assign

        #endregion Constructors

        #region Public Methods

        /// <summary>
        /// Copies the values to.
        /// </summary>
        /// <param name="destination">The destination.</param>
        /// <exception cref="System.ArgumentNullException">destination</exception>
        /// <exception cref="Torvolio.CyUtil.BaseArgumentException">Parameter has not type 'RoofDraggingProperties'. - destination</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            // The self check comes before the type check. Copying onto itself returns without
            // touching the base data.
            if (destination == this)
                return;

            RoofDraggMainProperties dest = destination as RoofDraggMainProperties;
            if (dest == null)
                throw new BaseArgumentException("Parameter has not type 'RoofDraggingProperties'.", "destination");

            // The base values are copied before this class's fields, so the fields of this class
            // are written last.
            base.CopyValuesTo(destination);

            // Assign copies from this instance into dest. The argument order is target first, then
            // source.
            RoofDraggMainProperties.Assign(dest, this);
        } // CopyValuesTo

        /// <summary>
        /// Copies the value from.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <exception cref="System.ArgumentNullException">source</exception>
        /// <exception cref="Torvolio.CyUtil.BaseArgumentException">Parameter has not type 'RoofDraggingProperties'. - source</exception>
        public override void CopyValuesFrom(CyDialogData source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            // Copying from itself is a no-op and returns before the type check.
            if (source == this)
                return;

            RoofDraggMainProperties src = source as RoofDraggMainProperties;
            if (src == null)
                throw new BaseArgumentException("Parameter has not type 'RoofDraggingProperties'.", "source");

            // The base values first, then this class's fields via Assign(this, src).
            base.CopyValuesFrom(source);
            RoofDraggMainProperties.Assign(this, src);
        } // CopyValuesFrom

        /// <summary>
        /// Override to add custom dialog pages.
        /// This method is called after when the dialog pages are added and before AddDialogControls is called. After the call to AddingDialogPages the AddedDialogPages event is raised.
        /// </summary>
        /// <param name="args">Informations about the dialog and the config category.</param>
        /// <returns>
        /// Gibt <c>true</c> wenn das Hinzufügen der Seiten erfolgreich war, sonst <c>false</c>
        /// </returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            try
            {
                // This method only raises the two events around an empty step and adds no pages
                // itself. Handlers of AddingDialogPages and AddedDialogPages receive the same args
                // object.
                AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
                base.FireAddingDialogPages(e);

                base.FireAddedDialogPages(e);
                return true;
            }
            catch (Exception ex)
            {
                // Only the stack trace is logged, not the exception message. Any failure in a
                // handler is turned into a false return rather than propagated.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// Reads the default values.
        /// </summary>
        /// <param name="eventArgs">Informationen über die Konfigurationskategorie.</param>
        /// <returns>
        /// Gibt <c>true</c> wenn das Laden der Werte erfolgreich war, sonst <c>false</c>
        /// </returns>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // The result of the base call is ignored. The return value reflects only whether this
            // class found a category.
            base.ReadDefaults(eventArgs);

            bool res = true;
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category != null)
            {
                CyConfigOption option = category.Options["DraggType"];
                // A missing option or a null value falls back to the literal in the else branch,
                // not to the field initializer. These differ for several keys: DisToStart is 0.5
                // here but 0 at construction, DisToEnd is 2.0 here but 0, DraggDistSide and
                // DraggDistFront are 0.2 here but 0.5, CircaOverhang is 0 here but 1.0, and
                // FirstDistance is 0 here but 0.32. The casts unbox, so a stored value of another
                // boxed type throws InvalidCastException. For example, an int stored under
                // "Overhang" cannot be read as double.
                if ((option != null) && (option.Value != null)) this.m_DraggType = (eDraggType)option.Value; else this.m_DraggType = eDraggType.rectangle;

                option = category.Options["Overhang"];
                if ((option != null) && (option.Value != null)) this.m_Overhang = (double)option.Value; else this.m_Overhang = 1.0;

                option = category.Options["DisToStart"];
                if ((option != null) && (option.Value != null)) this.m_DisToStart = (double)option.Value; else this.m_DisToStart = 0.5;

                option = category.Options["DisToEnd"];
                if ((option != null) && (option.Value != null)) this.m_DisToEnd = (double)option.Value; else this.m_DisToEnd = 2.0;

                option = category.Options["IsTileRowLeft"];
                if ((option != null) && (option.Value != null)) this.m_IsTileRowLeft = (bool)option.Value; else this.m_IsTileRowLeft = false;

                option = category.Options["DisTileRowLeft"];
                if ((option != null) && (option.Value != null)) this.m_DisTileRowLeft = (double)option.Value; else this.m_DisTileRowLeft = 0;

                option = category.Options["IsTileRowRight"];
                if ((option != null) && (option.Value != null)) this.m_IsTileRowRight = (bool)option.Value; else this.m_IsTileRowRight = false;

                option = category.Options["DisTileRowRight"];
                if ((option != null) && (option.Value != null)) this.m_DisTileRowRight = (double)option.Value; else this.m_DisTileRowRight = 0;

                option = category.Options["DraggDistSide"];
                if ((option != null) && (option.Value != null)) this.m_DraggDistSide = (double)option.Value; else this.m_DraggDistSide = 0.2;

                option = category.Options["DraggDistFront"];
                if ((option != null) && (option.Value != null)) this.m_DraggDistFront = (double)option.Value; else this.m_DraggDistFront = 0.2;

                option = category.Options["IsCircaOverhang"];
                if ((option != null) && (option.Value != null)) this.m_IsCircaOverhang = (bool)option.Value; else this.m_IsCircaOverhang = false;

                option = category.Options["CircaOverhang"];
                if ((option != null) && (option.Value != null)) this.m_CircaOverhang = (double)option.Value; else this.m_CircaOverhang = 0;

                option = category.Options["FirstDistance"];
                if ((option != null) && (option.Value != null)) this.m_FirstDistance = (double)option.Value; else this.m_FirstDistance = 0;

                option = category.Options["CountTileRows"];
                if ((option != null) && (option.Value != null)) this.m_CountTileRows = (int)option.Value; else this.m_CountTileRows = 0;

            }
            else
            {
                res = false;
            }

            // This runs even when the category is null, so default materials are still created if
            // none exist. It is also the only step here that touches materials.
            if (this.materials.Count == 0)
                this.CreateDefaultMaterials();

            return res;
        }

        /// <summary>
        /// Writes the default values.
        /// </summary>
        /// <param name="eventArgs">Informationen über die Konfigurationskategorie.</param>
        /// <returns>
        /// Gibt <c>true</c> wenn das Schreiben der Werte erfolgreich war, sonst <c>false</c>
        /// </returns>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // The result of the base call is ignored. A null category yields false, and none of
            // this class's values are written.
            base.WriteDefaults(eventArgs);

            bool res = true;
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category != null)
            {
                // Key names and stored types must match those read in ReadDefaults. Otherwise the
                // casts there fail or the fallback literal is used instead.
                CyConfigOption option = category.Options["DraggType", true];
                if (option != null) option.Value = this.m_DraggType;

                option = category.Options["Overhang", true];
                if (option != null) option.Value = this.m_Overhang;

                option = category.Options["DisToStart", true];
                if (option != null) option.Value = this.m_DisToStart;

                option = category.Options["DisToEnd", true];
                if (option != null) option.Value = this.m_DisToEnd;

                option = category.Options["IsTileRowLeft", true];
                if (option != null) option.Value = this.m_IsTileRowLeft;

                option = category.Options["DisTileRowLeft", true];
                if (option != null) option.Value = this.m_DisTileRowLeft;

                option = category.Options["IsTileRowRight", true];
                if (option != null) option.Value = this.m_IsTileRowRight;

                option = category.Options["DisTileRowRight", true];
                if (option != null) option.Value = this.m_DisTileRowRight;

                option = category.Options["DraggDistSide", true];
                if (option != null) option.Value = this.m_DraggDistSide;

                option = category.Options["DraggDistFront", true];
                if (option != null) option.Value = this.m_DraggDistFront;

                option = category.Options["IsCircaOverhang", true];
                if (option != null) option.Value = this.m_IsCircaOverhang;

                option = category.Options["CircaOverhang", true];
                if (option != null) option.Value = this.m_CircaOverhang;

                option = category.Options["FirstDistance", true];
                if (option != null) option.Value = this.m_FirstDistance;

                option = category.Options["CountTileRows", true];
                if (option != null) option.Value = this.m_CountTileRows;
            }
            else
            {
                res = false;
            }

            return res;
        }

        /// <summary>
        /// Creates a exact copy of this instance.
        /// </summary>
        /// <returns>
        /// The copy.
        /// </returns>
        public override object Clone()
        {
            // The copy constructor carries all fields except TempFirstDistance.
            return new RoofDraggMainProperties(this);
        }

        /// <summary>
        /// Populates the specified <see cref="T:System.Runtime.Serialization.SerializationInfo"></see> with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo"></see> to populate with data.</param>
        /// <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext"></see>) for this serialization.</param>
        /// <exception cref="T:System.Security.SecurityException">The caller does not have the required permission.</exception>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            // Properties and fields are mixed here but read the same values, because every
            // accessor is a plain field access. The key set must stay identical to the one read in
            // the serialization constructor.
            info.AddValue("DraggType", this.m_DraggType);
            info.AddValue("Overhang", this.Overhang);
            info.AddValue("DisToStart", this.DisToStart);
            info.AddValue("DisToEnd", this.DisToEnd);
            info.AddValue("IsTileRowLeft", this.IsTileRowLeft);
            info.AddValue("DisTileRowLeft", this.DisTileRowLeft);
            info.AddValue("IsTileRowRight", this.IsTileRowRight);
            info.AddValue("DisTileRowRight", this.DisTileRowRight);
            info.AddValue("DraggDistSide", this.m_DraggDistSide);
            info.AddValue("DraggDistFront", this.m_DraggDistFront);
            info.AddValue("IsCircaOverhang", this.m_IsCircaOverhang);
            info.AddValue("CircaOverhang", this.m_CircaOverhang);
            info.AddValue("FirstDistance", this.m_FirstDistance);
            info.AddValue("CountTileRows", this.CountTileRows);
        } // GetObjectData

        #endregion Public Methods

        #region Indexer

        /// <summary>
        /// Type
        /// </summary>
        public eDraggType DraggType
        {
            // None of these accessors validates its value. Negative distances or counts are stored
            // as given.
            get { return m_DraggType; }
            set { this.m_DraggType = value; }
        }

        /// <summary>
        /// Überstand
        /// </summary>
        public double Overhang
        {
            get { return m_Overhang; }
            set { this.m_Overhang = value; }
        }

        /// <summary>
        /// Abstand bis Anfang
        /// </summary>
        public double DisToStart
        {
            get { return m_DisToStart; }
            set { this.m_DisToStart = value; }
        }

        /// <summary>
        /// Abstand bis Ende
        /// </summary>
        public double DisToEnd
        {
            get { return m_DisToEnd; }
            set { this.m_DisToEnd = value; }
        }

        /// <summary>
        /// ist Ziegel linke Reihe?
        /// </summary>
        public bool IsTileRowLeft
        {
            get { return m_IsTileRowLeft; }
            set { this.m_IsTileRowLeft = value; }
        }

        /// <summary>
        /// Abstand linke Reihe
        /// </summary>
        public double DisTileRowLeft
        {
            get { return m_DisTileRowLeft; }
            set { this.m_DisTileRowLeft = value; }
        }

        /// <summary>
        /// ist Ziegel rechte Reihe?
        /// </summary>
        public bool IsTileRowRight
        {
            get { return m_IsTileRowRight; }
            set { this.m_IsTileRowRight = value; }
        }

        /// <summary>
        /// Abstand rechte Reihe
        /// </summary>
        public double DisTileRowRight
        {
            get { return m_DisTileRowRight; }
            set { this.m_DisTileRowRight = value; }
        }

        /// <summary>
        /// Hilfsfläche bis Rechtskante der ersten Ziegelreihe
        /// </summary>
        public double DraggDistSide
        {
            get { return m_DraggDistSide; }
            set { this.m_DraggDistSide = value; }
        }

        /// <summary>
        /// Hilfsfläche bis Vorderkante der ersten Ziegelreihe.
        /// </summary>
        public double DraggDistFront
        {
            get { return m_DraggDistFront; }
            set { this.m_DraggDistFront = value; }
        }

        /// <summary>
        /// Wird beim Verschieben oder Rotieren eine Breiche vorgegeben?
        /// </summary>
        public bool IsCircaOverhang
        {
            get { return m_IsCircaOverhang; }
            set { this.m_IsCircaOverhang = value; }
        }

        /// <summary>
        /// Wert für m_IsCircaOverhang
        /// </summary>
        public double CircaOverhang
        {
            get { return m_CircaOverhang; }
            set { this.m_CircaOverhang = value; }
        }

        /// <summary>
        /// Abstand bis erste Sparre
        /// Wird bei Insert gebraucht und auch beim Verschieben und Drehen bei Sattel.
        /// </summary>
        public double FirstDistance
        {
            get { return m_FirstDistance; }
            set { this.m_FirstDistance = value; }
        }

        /// <summary>
        /// Temporärer Abstand bis erste Sparre
        /// </summary>
        public double TempFirstDistance
        {
            get { return m_TempFirstDistance; }
            set { this.m_TempFirstDistance = value; }
        }

        /// <summary>
        /// Anzahl Ziegelreihe
        /// </summary>
        public int CountTileRows
        {
            get { return m_CountTileRows; }
            set { this.m_CountTileRows = value; }
        }

        #endregion Indexer

    } // RoofDraggMainProperties
} // FenviVan.MelvaTix.Elements.Roof
