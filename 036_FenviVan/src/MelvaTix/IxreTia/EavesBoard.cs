/*
 * Holds the dimensions of a board cross-section (width, height, top width, roof distance) and a
 * create flag. It moves these values between three stores: copying, .NET serialization and the
 * dialog-defaults configuration. Each store uses its own keys: GetObjectData and the protected
 * constructor share "Width"-style keys, while ReadDefaults and WriteDefaults use "mWidth"-style
 * option names inside the "EavesBoardProperties" category. ParentCrease and Tag are carried only
 * by CopyValues. GetCrossSectionPoly ignores the stored fields and builds its shape from its
 * arguments alone.
 */
using System;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;

using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;


namespace FenviVan.MelvaTix.IxreTia
{
	/// <summary>
	/// Klasse für Dachüberstände
	/// </summary>
	[Serializable]
	public class EavesBoard : 
        ICloneable, ISerializable, ICyDialogDefaultsProvider		
	{	
		#region Fields (5)

        double mWidth, mHeight, mTopMeasure, mRoofDistance;

        bool mWithCreateEavesBoard;
        /// <summary>
        /// Set by CopyValues, and so by Clone, to the source's reference. Serialization and the
        /// defaults methods never write it.
        /// </summary>
        Crease mParent = null;

        object mTag = null;

		#endregion Fields 

		#region Constructors (2) 

		/// <summary>
		/// Konstruktor.
		/// </summary>
        public EavesBoard()
		{
            // These five values reappear as the fallbacks in ReadDefaults, so a change here needs
            // the same change there.
            mWidth = 0.08;
            mHeight = 0.2;
            mTopMeasure = 0.03;
            mRoofDistance = 0;
            mWithCreateEavesBoard = false;
		}
		
		/// <summary>
		/// Copy-Konstruktor
		/// </summary>
		public EavesBoard(EavesBoard source)
		{
			// CopyValues assigns every field, so the copy points at the same ParentCrease and Tag
			// objects as the source.
			CopyValues(source);
		}
		
		/// <summary>
		/// Serialisierung, Konstruktor
		/// </summary>
		protected EavesBoard (SerializationInfo info, StreamingContext context)
		{ 
            // Keys must match those written in GetObjectData. mParent and mTag are not stored, so
            // they stay at their null initializers.
            mWidth = (double)info.GetValue("Width", typeof(double));
            mHeight = (double)info.GetValue("Height", typeof(double));
            mTopMeasure = (double)info.GetValue("TopMeasure", typeof(double));
            mRoofDistance = (double)info.GetValue("RoofDistance", typeof(double));
            mWithCreateEavesBoard = (bool)info.GetValue("WithCreateEavesBoard", typeof(bool));
		}
		#endregion Constructors 

		#region Properties (6) 

		/// <summary>
        /// Eigenschaft: True, wenn EavesBoard-Objekt erstellt werden soll
		/// </summary>
        public bool WithCreateEavesBoard
		{
            get { return mWithCreateEavesBoard; }
            set { mWithCreateEavesBoard = value; }
		}

		/// <summary>
		/// Distanz zum 'Böschungszeug' entfernt
		/// </summary>
		public double RoofDistance
		{
			get { return mRoofDistance;}
			set { mRoofDistance = value;}
		}

        /// <summary>
        /// Höhe des Sparrens
        /// </summary>
        public double Height
        {
            get
            {
                return mHeight;
            }
            set
            {
                mHeight = value;
            }
        }

		/// <summary>
		/// Breite des Sparrens
		/// </summary>
		public double Width
		{
			get
			{
				return mWidth;
			}
			set 
			{
				mWidth = value;
			}
		}

        /// <summary>
        /// Breite Oberkante des Sparrens
        /// </summary>
        public double TopMeasure
        {
            get
            {
                return mTopMeasure;
            }
            set
            {
                mTopMeasure = value;
            }
        }		

        /// <summary>
        /// Liefert das Eaves-Objekt.
        /// </summary>
        public Crease ParentCrease
        {
            get
            {
                return mParent;
            }
            set
            {
                mParent = value;
            }
        }

		/// <summary>
		/// Tag Objekt
		/// </summary>
		public object Tag
		{
			get { return mTag; }
			set { mTag = value; }
        } 

		#endregion Properties 

        #region ICloneable Members

        public object Clone()
        {
            return new EavesBoard(this);
        }

        #endregion

        /// <summary>
        /// Returns false only when the event carries no category. A missing "EavesBoardProperties"
        /// subcategory still returns true but leaves every field unchanged. Inside the subcategory,
        /// each absent or null option resets its field to the constructor default. For example, a
        /// category holding only mHeight = 0.25 yields width 0.08, height 0.25, top 0.03, distance
        /// 0 and flag false. The casts unbox, so values must be boxed double and bool, as
        /// WriteDefaults stores them.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory decl = eventArgs.ConfigCategory;
            if (decl != null)
            {
                CyConfigCategory catEavesBoard = decl.FindCategory("EavesBoardProperties");
                if (catEavesBoard != null)
                {
                    CyConfigOption w = catEavesBoard.Options["mWidth"];
                    if (w != null && w.Value != null)
                        mWidth = (double)w.Value;
                    else
                        mWidth = 0.08;

                    CyConfigOption h = catEavesBoard.Options["mHeight"];
                    if (h != null && h.Value != null)
                        mHeight = (double)h.Value;
                    else
                        mHeight = 0.2;

                    CyConfigOption tMeasure = catEavesBoard.Options["mTopMeasure"];
                    if (tMeasure != null && tMeasure.Value != null)
                        mTopMeasure = (double)tMeasure.Value;
                    else
                        mTopMeasure = 0.03;

                    CyConfigOption dist = catEavesBoard.Options["mRoofDistance"];
                    if (dist != null && dist.Value != null)
                        mRoofDistance = (double)dist.Value;
                    else
                        mRoofDistance = 0;

                    CyConfigOption wCreate = catEavesBoard.Options["mWithCreateEavesBoard"];
                    if (wCreate != null && wCreate.Value != null)
                        mWithCreateEavesBoard = (bool)wCreate.Value;
                    else
                        mWithCreateEavesBoard = false;
                }
            }
            else
                return false;
            return true;
        }

        /// <summary>
        /// Creates the "EavesBoardProperties" category when the lookup finds none. Option names
        /// mirror the ones ReadDefaults looks up. bRet is never changed, so false comes only from a
        /// null category.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            bool bRet = true;
            CyConfigCategory decl = eventArgs.ConfigCategory;
            if (decl != null)
            {
                CyConfigCategory catEavesBoard = decl.FindCategory("EavesBoardProperties");
                if (catEavesBoard == null)
                {
                    //Sollte es so nicht geben!
                    catEavesBoard = new CyConfigCategory("EavesBoardProperties");
                    decl.Categories.Add(catEavesBoard);
                }

                // When the two-argument indexer returns no option, that value is simply not
                // written.
                CyConfigOption confWidth = catEavesBoard.Options["mWidth", true];
                if (confWidth != null)
                {
                    confWidth.Value = mWidth;
                }

                CyConfigOption confHeight = catEavesBoard.Options["mHeight", true];
                if (confHeight != null)
                {
                    confHeight.Value = mHeight;
                }

                CyConfigOption confTopMeasure = catEavesBoard.Options["mTopMeasure", true];
                if (confTopMeasure != null)
                {
                    confTopMeasure.Value = mTopMeasure;
                }

                CyConfigOption confDist = catEavesBoard.Options["mRoofDistance", true];
                if (confDist != null)
                {
                    confDist.Value = mRoofDistance;
                }

                CyConfigOption confWEave = catEavesBoard.Options["mWithCreateEavesBoard", true];
                if (confWEave != null)
                {
                    confWEave.Value = mWithCreateEavesBoard;
                }
            }
            else
                return false;

            return bRet;
        }

        /// <summary>
        /// Wird zum Kopieren von Elementen aufgerufen
        /// </summary>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // These are the keys the protected constructor reads back, so renaming one here must
            // be matched there.
            info.AddValue("Width", mWidth);
            info.AddValue("Height", mHeight);
            info.AddValue("TopMeasure", mTopMeasure);
            info.AddValue("RoofDistance", mRoofDistance);
            info.AddValue("WithCreateEavesBoard", mWithCreateEavesBoard);
        }
        /// <summary>
        /// Setzt die Werte der Struktur.
        /// </summary>
        /// <param name="source"></param>
        public void CopyValues(EavesBoard source)
        {
            this.mWidth = source.mWidth;
            this.mHeight = source.mHeight;
            this.mTopMeasure = source.mTopMeasure;
            this.mRoofDistance = source.mRoofDistance;
            this.mWithCreateEavesBoard = source.mWithCreateEavesBoard;
            this.mParent = source.mParent;
            this.mTag = source.mTag;
        }

        //Ermittelt ein polygon, das den Dachsparren im Querschnitt darstellt.
        public Poly2 GetCrossSectionPoly(double xPos, double yPos, double dWidth, double dHeight, double topWidth)
		{
			// Bottom edge runs from xPos - dWidth to xPos at yPos, a slanted edge rises to xPos -
			// dWidth + topWidth at yPos + dHeight, and a vertical edge returns at xPos - dWidth.
			// With xPos 0, yPos 0 and the defaults 0.08, 0.2 and 0.03, the points are (-0.08, 0),
			// (0, 0), (-0.05, 0.2) and (-0.08, 0.2).
			Poly2 poly2 = new Poly2();
			poly2.Points.Add(new Vector2(xPos - dWidth, yPos));
			poly2.Points.Add(new Vector2(xPos, yPos));
			poly2.Points.Add(new Vector2(xPos - dWidth + topWidth, yPos + dHeight));
			poly2.Points.Add(new Vector2(xPos - dWidth, yPos + dHeight));
			return poly2;
		}
    }
}
