/*
 * Models a secondary roof face at the eaves whose reference values come from the first crease of
 * its section. Eaves height and overhang are stored as offsets from that parent crease and exposed
 * as absolute values. Pitch is stored absolutely by the base and exposed relatively through
 * PitchRelative. Compute derives LayerDistance, LayerHeight and SectionWidth from the parent's
 * crease line, and CreateRafterView uses them to build the rafter outline, so Compute must run
 * first. Defaults, serialization and copy methods call the base version before handling the cap's
 * own values.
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
	/// Dachtraufe als eigene, zur Hauptdachfläche geneigte Fläche.
	/// </summary>
	[Serializable]
	public class EavesCap : Crease, ICloneable, ISerializable, ICyDialogDefaultsProvider
	{
        /// <summary>
        /// When false, Compute does nothing and CreateRafterView returns false without touching the
        /// polygon. Unlike the two offsets below, it is serialized.
        /// </summary>
        private bool mCreateEavesCap;

        /// <summary>
        /// Offset added to ParentCrease.EavesHeight. Example: with a parent eaves height of 3.0,
        /// setting EavesHeight to -0.7 stores -3.7; if the parent rises to 3.2, the getter returns
        /// -0.5.
        /// </summary>
        double mEavesHeight;
        /// <summary>
        /// Offset from ParentCrease.Overhang in the same way: with a parent overhang of 0.5,
        /// setting Overhang to 2 stores 1.5.
        /// </summary>
        double mOverhang;

		#region Constructors (2) 

		/// <summary>
		/// Konstruktor.
		/// </summary>
        public EavesCap(Section parentSection)
            : base(parentSection)
		{
            // These setters read ParentCrease, so the section must already hold a Crease at
            // RoofCreases[0]. With a parent pitch of 40 degrees, the cap's pitch becomes 25
            // degrees, held in radians.
            PitchRelative = Torvolio.CyMath.Util.DegreesToRadians(15);
            EavesHeight = -0.7;
            Overhang = 2;
        }
		
		/// <summary>
		/// Copy-Konstruktor
		/// </summary>
		public EavesCap(EavesCap source)
            : base((Crease)source) 
		{
            // CreateEavesCap, Tag and the eaves height and overhang offsets are copied here.
            EavesCap.CopyValues(this, source);
        }
		
		/// <summary>
		/// Serialisierung, Konstruktor
		/// </summary>
		protected EavesCap (SerializationInfo info, StreamingContext context)
            : base(info, context)
		{
            // Only the flag is read back, so the offsets start at 0 and EavesHeight and Overhang
            // return the parent's values until they are set.
            mCreateEavesCap = (bool)info.GetValue("CreateEavesCap", typeof(bool));
		}
		#endregion Constructors

		#region Properties (5) 
        /// <summary>
        /// Eigenschaft: True, wenn die Dachtraufe erstellt werden soll
        /// </summary>
        public bool CreateEavesCap
        {
            get
            {
                return mCreateEavesCap;
            }
            set
            {
                mCreateEavesCap = value;
            }
        }

        /// <summary>
        /// Neigung relativ zur Hauptdachfläche
        /// </summary>
        public double PitchRelative
        {
            get
            {
                // Because Pitch is absolute, a later change of the parent's pitch alters this
                // relative value instead of the cap's pitch.
                return ParentCrease.Pitch - Pitch;
            }
            set
            {
                Pitch = ParentCrease.Pitch - value;
            }
        }

        /// <summary>
        /// Höhe der Traufe
        /// </summary>
        public double EavesHeight
        {
            get
            {
                return mEavesHeight + ParentCrease.EavesHeight;
            }
            set
            {
                mEavesHeight = value - ParentCrease.EavesHeight;
            }
        }

        /// <summary>
        /// Überhang
        /// </summary>
        public override double Overhang
        {
            get
            {
                return mOverhang + ParentCrease.Overhang;
            }
            set
            {
                mOverhang = value - ParentCrease.Overhang;
            }
        }

        /// <summary>
        /// Liefert das Crease-Objekt.
        /// </summary>
        public Crease ParentCrease
        {
            get
            {
                // Looked up on every access. If that entry is not a Crease, the result is null and
                // the offset properties fail when they dereference it.
                return ParentSection.RoofCreases[0] as Crease;
            }
        }
        #endregion Properties

        #region ICloneable Members
        public override object Clone()
        {
            return new EavesCap(this);
        }
        #endregion

        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // The base result is ignored. If the base loads a Pitch, the PitchRelative setter
            // below replaces it whenever "EavesCapProperties" exists.
            base.ReadDefaults(eventArgs);
            CyConfigCategory decl = eventArgs.ConfigCategory;
            if (decl != null)
            {
                CyConfigCategory catEavesCap = decl.FindCategory("EavesCapProperties");
                if (catEavesCap != null)
                {
                    CyConfigOption create = catEavesCap.Options["mCreateEavesCap"];
                    if (create != null && create.Value != null)
                        mCreateEavesCap = (bool)create.Value;
                    else
                        mCreateEavesCap = false;

                    // Values pass through the setters, so stored absolute defaults become offsets
                    // against the parent's current values.
                    CyConfigOption h = catEavesCap.Options["mEavesHeight"];
                    if (h != null && h.Value != null)
                        EavesHeight = (double)h.Value;
                    else
                        EavesHeight  = -0.70;

                    CyConfigOption oh = catEavesCap.Options["mOverhang"];
                    if (oh != null && oh.Value != null)
                        Overhang = (double)oh.Value;
                    else
                        Overhang = 2;

                    CyConfigOption p = catEavesCap.Options["mPitchRelative"];
                    if (p != null && p.Value != null)
                    {
                        PitchRelative = (double)p.Value;
                    }
                    else
                    {
                        PitchRelative = Torvolio.CyMath.Util.DegreesToRadians(15);
                    }
                }
            }
            else
                return false;
            return true;
        }

        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            bool bRet = true;

            base.WriteDefaults(eventArgs);

            CyConfigCategory decl = eventArgs.ConfigCategory;
            if (decl != null)
            {
                CyConfigCategory catEavesCap = decl.FindCategory("EavesCapProperties");
                if (catEavesCap == null)
                {
                    //Sollte es so nicht geben!
                    catEavesCap = new CyConfigCategory("EavesCapProperties");
                    decl.Categories.Add(catEavesCap);
                }

                CyConfigOption confCap = catEavesCap.Options["mCreateEavesCap", true];
                if (confCap != null)
                {
                    confCap.Value = mCreateEavesCap;
                }

                CyConfigOption confEavesHeight = catEavesCap.Options["mEavesHeight", true];
                if (confEavesHeight != null)
                {
                    // The getters are written, so absolute height, absolute overhang and relative
                    // pitch in radians are stored, which is the form ReadDefaults feeds back
                    // through the setters.
                    confEavesHeight.Value = EavesHeight;
                }

                CyConfigOption confOverhang = catEavesCap.Options["mOverhang", true];
                if (confOverhang != null)
                {
                    confOverhang.Value = Overhang;
                }

                CyConfigOption confPitchRelative = catEavesCap.Options["mPitchRelative", true];
                if (confPitchRelative != null)
                {
                    confPitchRelative.Value = PitchRelative;
                }
            }
            else
                return false;

            return bRet;
        }

        /// <summary>
        /// Wird zum Kopieren von Elementen aufgerufen
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context); //Grundobjekt kommt nach vorn.
            info.AddValue("CreateEavesCap", mCreateEavesCap);
        }

        #region CopyValues

        /// <summary>
        /// Kopiert alle Daten von einer Instanz in eine zweite.
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        public static void CopyValues(EavesCap a, EavesCap b)
        {
            // Copies from b into a. A null side does nothing, so CopyValuesTo and CopyValuesFrom
            // skip this part when the other crease is not an EavesCap. Offsets are copied rather
            // than absolute values, so a cap under another parent ends up with a different height
            // and overhang.
            if (a == null || b == null) return;

            a.CreateEavesCap = b.CreateEavesCap;
            a.mEavesHeight = b.mEavesHeight;
            a.mOverhang = b.mOverhang;
            a.Tag = b.Tag;            
        }

        /// <summary>
        /// Kopiert die Daten aus einem Crease-Struktur
        /// in diese Crease-Struktur.
        /// </summary>
        /// <param name="src"></param>
        public void CopyValuesFrom(EavesCap src)
        {
            // Runs the source's CopyValuesTo, which performs the base copy and then
            // CopyValues(this, src).
            src.CopyValuesTo(this);
        }
        #endregion CopyValues

        #region Overrides
        public override void CopyValuesTo(RoofCrease destination)
		{
			base.CopyValuesTo(destination);
			CopyValues(destination as EavesCap, this);
		}
		
		public override void CopyValuesFrom(RoofCrease source)
		{
			base.CopyValuesFrom(source);
			CopyValues (this, source as EavesCap);
		}
		
		public override double GetHeightAboutWall()
		{
            // Compute sets LayerDistance to 0 first, so the result becomes EavesHeight +
            // tan(Pitch) * Overhang. For example, -0.7 + 0.466 * 2 ≈ 0.23 at a 25 degree pitch.
            double dDelta = LayerDistance - Overhang;
            return EavesHeight - Util.Tan(this.Pitch) * dDelta;
		}

        public override bool CreateRafterView(
            double dPos, 
            bool bMirrow, 
            Torvolio.CyMath.Geo2D.Poly2 poly, 
            double deltaOverhang,
            Crease oppositeCrease)
        {
            if (!mCreateEavesCap) return false;

            double dCos = Util.Cos(this.Pitch);
            double rafterHeight = Rafter.Height;

            double dAngle = 90;
            double TopCutAngle = 0;
            double hc = 0.01;

            if (Rafter.HeadDistance > 0.01) 
                hc = Rafter.HeadDistance;

            dAngle = GetCutAngle(Rafter.CutType1, Rafter.CutAngle1);

            #region Variablen deklarieren
            long cpC = 0;
            Line2 pitchBaseLine = new Line2();
            Line2 hozizontalBaseLine = new Line2();
            Line2 hozizontalRafterLine = new Line2();
            Line2 pitchBaseLine2 = new Line2();
            Line2 vertLine = new Line2();
            Vector2[] cp = new Vector2[8];
            pitchBaseLine.p1.x = 0;
            pitchBaseLine.p1.y = LayerHeight;
            pitchBaseLine.p2.x = pitchBaseLine.p1.x + 100 * Util.Cos(this.Pitch);
            pitchBaseLine.p2.y = pitchBaseLine.p1.y + 100 * Util.Sin(this.Pitch);
            hozizontalBaseLine.p1.x = 0;
            // Lower rafter edge, parallel to the upper one. Dividing by cos(Pitch) turns the
            // perpendicular height into a vertical drop: a height of 0.2 at 30 degrees gives 0.2 /
            // 0.866 ≈ 0.231.
            hozizontalBaseLine.p1.y = LayerHeight - rafterHeight/dCos; 
            hozizontalBaseLine.p2.x = hozizontalBaseLine.p1.x + 100 * Util.Cos(this.Pitch);
            hozizontalBaseLine.p2.y = hozizontalBaseLine.p1.y + 100 * Util.Sin(this.Pitch);
            #endregion Variablen deklarieren

            #region Unterkante Sparren

            Vector2 rPoint = new Vector2();
            // The eaves end lies Overhang + deltaOverhang before LayerDistance. The vertical line
            // at dX meets the upper edge at the first corner.
            double dX = LayerDistance - Overhang - deltaOverhang;
            pitchBaseLine.IntersectLine(new Line2(dX, 1, dX, 0), rPoint);
            cp[0] = new Vector2(rPoint); cpC++;

            Vector2 tmpPoint = new Vector2();
            tmpPoint.x = cp[0].x + hc * Util.Cos(Util.DegreesToRadians(dAngle));
            // A step of length hc in the cut direction, converted from degrees, forms the head
            // cut.
            tmpPoint.y = cp[0].y + hc * Util.Sin(Util.DegreesToRadians(dAngle));

            hozizontalRafterLine = new Line2(new Vector2(cp[0]), new Vector2(tmpPoint));

            double boBaDist = -(pitchBaseLine.GetDistanceTo(tmpPoint)/100);

            //Sparren auf First setzen!
            if ((Rafter.CutType2 != eRafterCutType.Layer1Dach2First) && 
                (Rafter.CutType1 != eRafterCutType.First3) && 
                (Rafter.Height - boBaDist > 0.001))
            {
                // Horizontal for a First3 top cut, otherwise the cap pitch minus CutAngle2. The
                // degree round trip leaves that radian difference unchanged.
                if (Rafter.CutType2 == eRafterCutType.First3)//Schnitt auf First waagerecht
                    TopCutAngle = 0;
                else
                    TopCutAngle = Util.DegreesToRadians((Util.RadiansToDegrees(this.Pitch)) - (Util.RadiansToDegrees(Rafter.CutAngle2)));

                pitchBaseLine2 = new Line2();
                pitchBaseLine2.p1.x = hozizontalRafterLine.p2.x; 
                pitchBaseLine2.p1.y = hozizontalRafterLine.p2.y;
                pitchBaseLine2.p2.x = pitchBaseLine2.p1.x + 1 * Util.Cos(TopCutAngle);
                pitchBaseLine2.p2.y = pitchBaseLine2.p1.y + 1 * Util.Sin(TopCutAngle);
                cp[cpC] = new Vector2(hozizontalRafterLine.p2); cpC++;

                if (pitchBaseLine2.IntersectLine(hozizontalBaseLine, rPoint) != Line2.IntersectLineResult.No_Intersection)
                {
                    cp[cpC] = new Vector2(rPoint); cpC++;
                }
            }
            else
            {
                if (hozizontalRafterLine.IntersectLine(hozizontalBaseLine, rPoint) != Line2.IntersectLineResult.No_Intersection)
                {
                    cp[cpC] = new Vector2(rPoint); cpC++;
                }
            }
            #endregion Unterkante Sparren
            #region Oberkante Sparren
            // For Dach1OnPitch, the end is the point on the upper edge at LayerDistance +
            // SectionWidth. From there the end line runs along the parent's pitch, unless that
            // pitch is near vertical, in which case the vertical line is kept.
            if (RafterRidgeType == eRafterRidgeType.Dach1OnPitch)
            {
                double clayerSectionWidth = LayerDistance + (SectionWidth);
                vertLine = new Line2(clayerSectionWidth, 0, clayerSectionWidth, 1);
                Vector2 vrPoint = new Vector2();
                pitchBaseLine.IntersectLine(vertLine, vrPoint);//vrPoint: Schnittpunkt vertLine in layerpitch

                double dpitch = ParentCrease.Pitch;
                if (Util.Abs(Util.Cos(dpitch)) > 0.00001)
                {
                    vertLine = new Line2(vrPoint, new Vector2(vrPoint.x + 1 * Util.Cos(dpitch), vrPoint.y + 1 * Util.Sin(dpitch)));
                }
            }
            else//Normal->rafterridge ist 0
            {
                // As a side effect, any other ridge type is overwritten with Dach1OnFirst2, and
                // the end becomes a vertical cut pulled back by RafterRidgeCutProjection.
                RafterRidgeType = eRafterRidgeType.Dach1OnFirst2;
                double clayerSectionWidth = LayerDistance + SectionWidth - RafterRidgeCutProjection;
                vertLine = new Line2(clayerSectionWidth, 0, clayerSectionWidth, 100);
            }

            if (hozizontalBaseLine.IntersectLine(vertLine, rPoint) != Line2.IntersectLineResult.No_Intersection)
            {
                cp[cpC] = new Vector2(rPoint); cpC++;
            }

            if (pitchBaseLine.IntersectLine(vertLine, rPoint) != Line2.IntersectLineResult.No_Intersection)
            {
                cp[cpC] = new Vector2(rPoint); cpC++;
            }
            #endregion Oberkante Sparren

            // Collects up to five corners. Index 1 must exist because its point receives the
            // rafter's tag, and tagging happens before the mirroring about dPos.
            poly.Points.Clear();
            for (long i = 0; i < cpC; i++)
            {
                poly.Points.Add(new Vector2(cp[i].x, cp[i].y));
            }
            poly.Points[0].Tag = this;
            poly.Points[1].Tag = Rafter.Tag;
            SectionPair.PairMath.MirroringHor(bMirrow, dPos, poly);

            return true;
        }
		
		public void Compute()
		{
            if (mCreateEavesCap)
            {
                // Near-zero height offsets snap to 0, and an overhang offset under 0.04 becomes
                // 0.05: for example, 0.03 becomes 0.05 while 0.04 stays.
                if (Util.Abs(mEavesHeight) < 0.00001) { mEavesHeight = 0; }
                if (mOverhang < 0.04) { mOverhang = 0.05; }

                // Must precede GetHeightAboutWall, which reads LayerDistance.
                LayerDistance = 0;
                LayerHeight = GetHeightAboutWall();
                Line2 line1 = GetCreaseLine(eDirectionLineRefPoint.eWallPoint, false);
                Line2 line2 = ParentCrease.GetCreaseLine(eDirectionLineRefPoint.eWallPoint, false);
                Vector2 v = new Vector2();
                // SectionWidth is the x of the point where the two crease lines meet, or 0 when
                // they do not meet.
                if (line1.IntersectLine(line2, v) != Line2.IntersectLineResult.No_Intersection)
                {
                    SectionWidth = v.x;
                }
                else
                {
                    SectionWidth = 0;
                }

                this.Battens.Compute();
            }
		}
		
		public Vector2 IntersectOnCrease()
		{
			Vector2 v = new Vector2();		   
			Line2 line1 = this.GetCreaseLine(eDirectionLineRefPoint.eEavePoint,false);
			Line2 line2 = this.ParentCrease.GetCreaseLine(eDirectionLineRefPoint.eEavePoint,false);
			if (line2.IntersectLine(line1, v) != Line2.IntersectLineResult.No_Intersection)
			{
                return v;
			}		   
			// The same (0, 0) is returned when the lines do not meet, so it cannot be told apart
			// from a real intersection at the origin.
			return new Vector2(0, 0);
		}
        #endregion Overrides

        public void Init(Section parentSection)
        {
            // ParentCrease, and through it every offset property, reads the section set here.
            ParentSection = parentSection;
        }
    }
}
