/*
 * Computes where parallel beams sit across a field along local X and turns those positions into 3D
 * beam axis lines. The abstract ParamFieldDivider holds the shared parameters: field bounds, fixed
 * edge beams, widths, height, overhangs and border distances. It loads them from a serialization
 * stream or from dialog defaults, and GetBeamAxisList builds lines from whatever positions a
 * subclass's GetAxisDists returns. ParamDivideVariable stretches the spacing so all gaps are
 * equal, while ParamDivideInvariable keeps the spacing fixed and moves the leftover to the start,
 * middle or end. Both GetAxisDists methods write results back into fields such as mCntBeams, so
 * later calls and dialogs see changed state.
 */
using System;
using System.Runtime.Serialization;
using System.Runtime.Hosting;

using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyRoof;
using Torvolio.CyVisu;

using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;

using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Dialogs;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;

using FenviVan.MelvaTix.Elements.BeamTools;

namespace FenviVan.MelvaTix.Elements.Beams
{
    #region ParamFieldDivider
    /// <summary>
    /// Shared divider parameters; subclasses supply DivideType, Clone and the position list from
    /// GetAxisDists, which GetBeamAxisList turns into lines. Subclasses overwrite some public
    /// fields while computing positions.
    /// </summary>
    [Serializable]
    public abstract class ParamFieldDivider : ICloneable, ISerializable, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Balken Neigung zu Z, Z+:Gegen-Uhr (-90°..90°)
        /// </summary>
        public Double mAngleZ;
        /// <summary>
        /// Balken SeparationsAbstand zueinander (0: A-abstand selber berechnen)
        /// </summary>
        public Double mCntSep;
        /// <summary>
        /// Decides how far above mSuppHeight the axis lines sit in GetBeamAxisList: center adds
        /// half of mBeamHeight, bottom adds all of it, and any other value adds nothing.
        /// </summary>
        public ePlacePosHeightTyp mBeamHeightOrientation = ePlacePosHeightTyp.bottom;
        /// <summary>
        /// When true, the first position is a beam flush with the field start, sized by
        /// mBeamWidthLeft; mFixEnd does the same at the end with mBeamWidthRight.
        /// </summary>
        public Boolean mFixStart = true;
        public Boolean mFixEnd = true;
        /// <summary>
        /// Width of inner beams; the variable divider also uses it to push an unfixed edge half a
        /// width outward.
        /// </summary>
        public double mBeamWidth = 0.1;
        public double mBeamWidthLeft = 0.1;
        public double mBeamWidthRight = 0.1;
        public double mBeamHeight = 0.2;

        /// <summary>
        /// Field end along local X; with mStartPos it bounds the positions, and Fieldbroad is their
        /// difference.
        /// </summary>
        public Double mEndPos = 4;
        /// <summary>
        /// Beam length along local Y when GetBeamAxisList has no surfaces; an absolute value of
        /// 0.001 or less falls back to 3.0.
        /// </summary>
        public Double mAreaLen = 3;
        /// <summary>
        /// Axisabstand (0: verteilt sich der Platz)
        /// </summary>
        protected Double mAxisMeasure = 0.75;
        /// <summary>
        /// Anzahl der Balken
        /// </summary>
        public Double mCntBeams;

        /// <summary>
        /// hoehe des auflagers
        /// </summary>
        public double mSuppHeight;

        /// <summary>
        /// Ueberstand 1
        /// </summary>
        public double mOverhang1;
        /// <summary>
        /// Ueberstand 2
        /// </summary>
        public double mOverhang2;

        public double mStartPos;

        /// <summary>
        /// GetAxisDists divides the fixed edge widths by the cosine of this value, so 0 leaves them
        /// unchanged and larger rotations widen the edge offset.
        /// </summary>
        public double mBeamRotX;

        /// <summary>
        /// Distance inside the first position at which an extra axis is added; it takes effect only
        /// when useBorderMeasures is set and the value exceeds 0.001.
        /// </summary>
        public double borderAxisMeasureBegin;

        /// <summary>
        /// Same as the begin distance, measured back from the last position.
        /// </summary>
        public double borderAxisMeasureEnd;

        public bool useBorderMeasures;

        /// <summary>
        /// Leaves every field at its initializer value.
        /// </summary>
        public ParamFieldDivider()
        {
        }
        /// <summary>
        /// Copies only the base fields; subclass fields such as mAboutAxisMeasure keep their
        /// initializers.
        /// </summary>
        public ParamFieldDivider(ParamFieldDivider source)
        {
            Copy(this, source);
        }
        /// <summary>
        /// Reads the entries written by GetObjectData under the same names; any required entry that
        /// is missing makes GetValue throw.
        /// </summary>
        public ParamFieldDivider(SerializationInfo info, StreamingContext context)
        {
            mBeamHeightOrientation = (ePlacePosHeightTyp)info.GetValue("BeamHeightOrientation", typeof(ePlacePosHeightTyp));
            mFixStart = (Boolean)info.GetValue("FixStart", typeof(Boolean));
            mFixEnd = (Boolean)info.GetValue("FixEnd", typeof(Boolean));

            mCntSep = (Double)info.GetValue("CntSep", typeof(Double));
            mCntBeams = (Double)info.GetValue("CntBeams", typeof(Double));
            mBeamWidth = (Double)info.GetValue("BeamWidth", typeof(Double));
            mBeamWidthLeft = (Double)info.GetValue("BeamWidthLeft", typeof(Double));
            mBeamWidthRight = (Double)info.GetValue("BeamWidthRight", typeof(Double));
            mBeamHeight = (Double)info.GetValue("BeamHeight", typeof(Double));
            mSuppHeight = (Double)info.GetValue("SuppHeight", typeof(Double));
            mOverhang1 = (Double)info.GetValue("Overhang1", typeof(Double));
            mOverhang2 = (Double)info.GetValue("Overhang2", typeof(Double));
            mStartPos = (Double)info.GetValue("StartPos", typeof(Double));
            mEndPos = (Double)info.GetValue("EndPos", typeof(Double));
            mAreaLen = (Double)info.GetValue("AreaLen", typeof(Double));
            mAxisMeasure = (Double)info.GetValue("AxisMeasure", typeof(Double));
            mAngleZ = (Double)info.GetValue("AngleZ", typeof(Double));
            // BeamRotX is optional in the stream; if it is absent, the catch sets the rotation to
            // 0.
            try
            {
                mBeamRotX = (Double)info.GetValue("BeamRotX", typeof(Double));
            }
            catch
            {
                mBeamRotX = 0.0;
            }

            // The three border values are read as a group, so one missing entry resets all three,
            // including a begin value that was already read.
            try
            {
                borderAxisMeasureBegin = (Double)info.GetValue("borderAxisMeasureBegin", typeof(Double));
                borderAxisMeasureEnd = (Double)info.GetValue("borderAxisMeasureEnd", typeof(Double));
                useBorderMeasures = (Boolean)info.GetValue("useBorderMeasures", typeof(Boolean));
            }
            catch
            {
                borderAxisMeasureEnd = borderAxisMeasureBegin = 0.0;
                useBorderMeasures = false;
            }
        }
        /// <summary>
        /// Copies every base field from pSrc to pDes; Clone in each subclass adds its own fields
        /// afterwards.
        /// </summary>
        protected void Copy(ParamFieldDivider pDes, ParamFieldDivider pSrc)
        {
            pDes.mBeamHeightOrientation = pSrc.mBeamHeightOrientation;
            pDes.mFixStart = pSrc.mFixStart;
            pDes.mFixEnd = pSrc.mFixEnd;
            pDes.mCntSep = pSrc.mCntSep;
            pDes.mBeamWidth = pSrc.mBeamWidth;
            pDes.mBeamWidthLeft = pSrc.mBeamWidthLeft;
            pDes.mBeamWidthRight = pSrc.mBeamWidthRight;
            pDes.mBeamHeight = pSrc.mBeamHeight;
            pDes.mAxisMeasure = pSrc.mAxisMeasure;
            pDes.mStartPos = pSrc.mStartPos;
            pDes.mEndPos = pSrc.mEndPos;
            pDes.mAreaLen = pSrc.mAreaLen;
            pDes.mCntBeams = pSrc.mCntBeams;
            pDes.mAngleZ = pSrc.mAngleZ;
            pDes.mSuppHeight = pSrc.mSuppHeight;
            pDes.mOverhang1 = pSrc.mOverhang1;
            pDes.mOverhang2 = pSrc.mOverhang2;
            pDes.mBeamRotX = pSrc.mBeamRotX;
            pDes.borderAxisMeasureBegin = pSrc.borderAxisMeasureBegin;
            pDes.borderAxisMeasureEnd = pSrc.borderAxisMeasureEnd;
            pDes.useBorderMeasures = pSrc.useBorderMeasures;
        }
        /// <summary>
        /// Ignores the current instance and copies pSrc into pDes.
        /// </summary>
        internal void TransferValuesTo(ParamFieldDivider pDes, ParamFieldDivider pSrc)
        {
            Copy(pDes, pSrc);
        }

        /// <summary>
        /// Subclasses call this first and then add their own entries; the names must match those
        /// read by the serialization constructor.
        /// </summary>
        public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("BeamHeightOrientation", mBeamHeightOrientation);
            info.AddValue("FixStart", mFixStart);
            info.AddValue("FixEnd", mFixEnd);

            info.AddValue("CntSep", mCntSep);
            info.AddValue("CntBeams", mCntBeams);
            info.AddValue("BeamWidth", mBeamWidth);
            info.AddValue("BeamWidthLeft", mBeamWidthLeft);
            info.AddValue("BeamWidthRight", mBeamWidthRight);
            info.AddValue("BeamHeight", mBeamHeight);
            info.AddValue("SuppHeight", mSuppHeight);
            info.AddValue("Overhang1", mOverhang1);
            info.AddValue("Overhang2", mOverhang2);
            info.AddValue("StartPos", mStartPos);
            info.AddValue("EndPos", mEndPos);
            info.AddValue("AreaLen", mAreaLen);
            info.AddValue("AxisMeasure", mAxisMeasure);
            info.AddValue("AngleZ", mAngleZ);
            info.AddValue("BeamRotX", mBeamRotX);

            info.AddValue("borderAxisMeasureBegin", borderAxisMeasureBegin);
            info.AddValue("borderAxisMeasureEnd", borderAxisMeasureEnd);
            info.AddValue("useBorderMeasures", useBorderMeasures);
        }
        #region ICyDialogDefaultsProvider Members
		/// <summary>
		/// Each option that is missing or holds null falls back to a default. These defaults match
		/// the field initializers except orientation, which becomes center instead of bottom.
		/// BeamRotX and the border values are not read, so they keep their current values. The
		/// casts are not checked, so an option holding another type throws. The method returns
		/// false without changing anything when there is no category.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) {
			CyConfigCategory config = eventArgs.ConfigCategory;
            bool result = true;
			if (config != null) {
				CyConfigOption option;
				option = config.Options["BeamHeightOrientation"];
				if (option != null && option.Value != null) {
                    mBeamHeightOrientation = (ePlacePosHeightTyp)option.Value;
				} else {
                    mBeamHeightOrientation = ePlacePosHeightTyp.center;
				}
                option = config.Options["FixStart"];
                if (option != null && option.Value != null)
                {
                    mFixStart = (bool)option.Value;
                }
                else
                {
                    mFixStart = true;
                }
                option = config.Options["FixEnd"];
                if (option != null && option.Value != null)
                {
                    mFixEnd = (bool)option.Value;
                }
                else
                {
                    mFixEnd = true;
                }
				// A count of 0 makes the variable divider derive the number of gaps from the
				// spacing instead.
				option = config.Options["CntSep"];
				if (option != null && option.Value != null) {
					mCntSep = (double)option.Value;
				} else {
					mCntSep = 0;
				}
				// A count of 0 makes the invariable divider derive the count from AxisMeasure.
				option = config.Options["CntBeams"];
				if (option != null && option.Value != null) {
					mCntBeams = (double)option.Value;
				} else {
					mCntBeams = 0;
				}
				option = config.Options["BeamWidth"];
				if (option != null && option.Value != null) {
					mBeamWidth = (double)option.Value;
				} else {
					mBeamWidth = 0.1;
				}
				option = config.Options["BeamWidthLeft"];
				if (option != null && option.Value != null) {
					mBeamWidthLeft = (double)option.Value;
				} else {
					mBeamWidthLeft = 0.1;
				}
				option = config.Options["BeamWidthRight"];
				if (option != null && option.Value != null) {
					mBeamWidthRight = (double)option.Value;
				} else {
					mBeamWidthRight = 0.1;
				}
				option = config.Options["BeamHeight"];
				if (option != null && option.Value != null) {
					mBeamHeight = (double)option.Value;
				} else {
					mBeamHeight = 0.2;
				}
				option = config.Options["SuppHeight"];
				if (option != null && option.Value != null) {
					mSuppHeight = (double)option.Value;
				} else {
					mSuppHeight = 0.0;
				}
				option = config.Options["Overhang1"];
				if (option != null && option.Value != null) {
					mOverhang1 = (double)option.Value;
				} else {
					mOverhang1 = 0.0;
				}
				option = config.Options["Overhang2"];
				if (option != null && option.Value != null) {
					mOverhang2 = (double)option.Value;
				} else {
					mOverhang2 = 0.0;
				}
				option = config.Options["StartPos"];
				if (option != null && option.Value != null) {
					mStartPos = (double)option.Value;
				} else {
					mStartPos = 0;
				}
				option = config.Options["EndPos"];
				if (option != null && option.Value != null) {
					mEndPos = (double)option.Value;
				} else {
					mEndPos = 4;
				}
				option = config.Options["AreaLen"];
				if (option != null && option.Value != null) {
					mAreaLen = (double)option.Value;
				} else {
					mAreaLen = 3;
				}
				option = config.Options["AxisMeasure"];
				if (option != null && option.Value != null) {
					mAxisMeasure = (double)option.Value;
				} else {
					mAxisMeasure = 0.75;
				}
				option = config.Options["AngleZ"];
				if (option != null && option.Value != null) {
					mAngleZ = (double)option.Value;
				} else {
					mAngleZ = 0;
				}
			} else {
                result = false;
			}
            
            return result;
		}
		/// <summary>
		/// The second indexer argument asks for a missing option to be created. The value is
		/// assigned only when the returned option already holds a non-null Value. BeamRotX and the
		/// border values are not written.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) {
			bool result = true;
			CyConfigCategory config = eventArgs.ConfigCategory;
			if (config != null) {
				CyConfigOption option;
				option = config.Options["BeamHeightOrientation", true];
				if (option != null && option.Value != null) {
					option.Value = mBeamHeightOrientation;
				}
                option = config.Options["FixStart", true];
                if (option != null && option.Value != null)
                {
                    option.Value = mFixStart;
                }
                option = config.Options["FixEnd", true];
                if (option != null && option.Value != null)
                {
                    option.Value = mFixEnd;
                }
                option = config.Options["CntSep", true];
				if (option != null && option.Value != null) {
					option.Value = mCntSep;
				}
				option = config.Options["CntBeams", true];
				if (option != null && option.Value != null) {
					option.Value = mCntBeams;
				}
				option = config.Options["BeamWidth", true];
				if (option != null && option.Value != null) {
					option.Value = mBeamWidth;
				}
				option = config.Options["BeamWidthLeft", true];
				if (option != null && option.Value != null) {
					option.Value = mBeamWidthLeft;
				}
				option = config.Options["BeamWidthRight", true];
				if (option != null && option.Value != null) {
					option.Value = mBeamWidthRight;
				}
				option = config.Options["BeamHeight", true];
				if (option != null && option.Value != null) {
					option.Value = mBeamHeight;
				}
				option = config.Options["SuppHeight", true];
				if (option != null && option.Value != null) {
					option.Value = mSuppHeight;
				}
				option = config.Options["Overhang1", true];
				if (option != null && option.Value != null) {
					option.Value = mOverhang1;
				}
				option = config.Options["Overhang2", true];
				if (option != null && option.Value != null) {
					option.Value = mOverhang2;
				}
				option = config.Options["StartPos", true];
				if (option != null && option.Value != null) {
					option.Value = mStartPos;
				}
				option = config.Options["EndPos", true];
				if (option != null && option.Value != null) {
					option.Value = mEndPos;
				}
				option = config.Options["AreaLen", true];
				if (option != null && option.Value != null) {
					option.Value = mAreaLen;
				}
				option = config.Options["AxisMeasure", true];
				if (option != null && option.Value != null) {
					option.Value = mAxisMeasure;
				}
				option = config.Options["AxisMeasure", true];
				if (option != null && option.Value != null) {
					option.Value = mAxisMeasure;
				}
				option = config.Options["AngleZ", true];
				if (option != null && option.Value != null) {
					option.Value = mAngleZ;
				}
			} else {
				result = false;
			}
			return result;
		}
		#endregion


        #region abstract
        public abstract object Clone();
        /// <summary>
        /// The variable divider overrides the setter so that a new value also becomes its requested
        /// spacing.
        /// </summary>
        public virtual double AxisMeasure
        {
            get
            {
                return mAxisMeasure;
            }
            set
            {
                mAxisMeasure = value;
            }
        }
        /// <summary>
        /// Returns null here; subclasses return positions along local X.
        /// </summary>
        public virtual DoubleCollection GetAxisDists()
        {
            return null;
        }
        public abstract eDivideType DivideType
        {
            get;
        }
        #endregion

        /// <summary>
        /// Liefert die effektive Breite (Mittelwerte im Workbench)
        /// endPos-startPos
        /// </summary>
        public Double Fieldbroad
        {
            // Example: start 1 and end 4 give 3; assigning 5 keeps the start at 1 and moves the
            // end to 6.
            get
            {
                return mEndPos - mStartPos;
            }
            set
            {
                mEndPos = mStartPos + value;
            }
        }

        /// <summary>
        /// Ermittelt die Balkenaxis im Raum
        /// surfacePolyList kann null sein, daher wird ein einfaches WO-Winneigung-Axislist
        /// generiert (mit der oben gesetzten Hoehe und den Winkeln)
        /// </summary>
        /// <param name="mat">Matrix, die das Axissystem im Raum orientiert</param>
        /// <param name="surfacePolyList">Polygone auf denen die Balken gelegt werden koennen</param>
        public Line3List GetBeamAxisList(Matrix34 mat, Poly3List surfacePolyList)
        {
            // Gets positions from GetAxisDists and the beam length and lift height. It then either
            // clips rays against surface polygons or builds straight lines. Each line's p1.Tag
            // carries a vector (0, width, beam height) describing the beam section.
            Line3List lis = new Line3List();

            Double lastLenght = 3.0;
            if (Util.Abs(mAreaLen)>0.001)
            {
                lastLenght = mAreaLen;
            }
            DoubleCollection measures = GetAxisDists();

            // Lines span local Y from -mOverhang1 to length+mOverhang2; for example, mAreaLen 0
            // with overhangs 0.2 and 0.3 gives -0.2 to 3.3.
            Double len1 = -mOverhang1;
            Double len2 = lastLenght + mOverhang2;

            Double height = mSuppHeight;
            // Example: mSuppHeight 0 and mBeamHeight 0.2 give height 0.2 for bottom, 0.1 for
            // center and 0 otherwise.
            switch (mBeamHeightOrientation)
            {
                case ePlacePosHeightTyp.center:
                    height += 0.5 * mBeamHeight;
                    break;
                case ePlacePosHeightTyp.bottom:
                    height += mBeamHeight;
                    break;
            }
            // Index of the last position, used to choose mBeamWidthRight for a fixed end.
            int i_maxC = measures.Count - 1;

            // hier erfolgt ein ALTERNATIVE ZUR ANLAGE VON OBERFLAECHEN (null)
            if (surfacePolyList != null && surfacePolyList.Count > 0)
            {
                // Ray direction in the local XY plane from mAngleZ; an angle of 0 gives +Y, the
                // same direction the fallback lines take.
                Vector3 vN = new Vector3(Math.Sin(mAngleZ), Math.Cos(mAngleZ), 0);

                // One ray per position, starting at (position, 0, 0) and tagged with the beam's
                // section vector so the tag survives clipping.
                RayXYZArray ag = new RayXYZArray();
                for (int i = 0; i < measures.Count; i++)
                {
                    Double mEntry = measures[i].Value;

                    Vector3 vec;
                    // With a single position and both ends fixed, this branch wins, so that beam
                    // gets the left width.
                    if (i == 0 && mFixStart)
                    {
                        vec = new Vector3(0, mBeamWidthLeft, mBeamHeight);
                    }
                    else if (i == i_maxC && mFixEnd)
                    {
                        vec = new Vector3(0, mBeamWidthRight, mBeamHeight);
                    }
                    else
                    {
                        vec = new Vector3(0, mBeamWidth, mBeamHeight);
                    }
                    ag.Add(new RayXYZ(false, new Vector3(mEntry, 0, 0), vN, vec));
                }
                // Every polygon must be a CyRoofSurface or the cast throws. Each surface clips the
                // whole ray set, so one position can yield several lines and the results of all
                // surfaces are appended.
                foreach (Poly3 ipOut in surfacePolyList)
                {
                    CyRoofSurface rosur = (CyRoofSurface)ipOut;
                    RayXYZArray isn_p = FenviVan.MelvaTix.GeoTools.AxisClipping.ClippAxisList(ag, rosur, null);
                    if (isn_p != null)
                    {
                        // Combines a lift of height along Z with mat, so clipped rays in local
                        // coordinates move up to the beam axis and into place.
                        Matrix34 matPartial = Matrix34.Translation(0, 0, height) * mat;
                        foreach (RayXYZ rxyz in isn_p.Rays)
                        {
                            // spezielle beide Enden am ORG speichern (die an der Schnittstelle?)
                            Vector3 vT = rxyz.Tag as Vector3;
                            Line3 li3 = new Line3(matPartial.MultPoint(rxyz.Org), matPartial.MultPoint(rxyz.End));
                            if (vT != null)
                            {
                                // Carries the section vector from the clipped ray onto the line
                                // start, as the fallback branch does.
                                li3.p1.Tag = vT;
                            }
                            lis.Add(li3);
                        }
                    }
                }
            }
            else
            {
                // Without surfaces, each position gives one line parallel to local Y at constant
                // height, and mAngleZ is not applied.
                for (int i = 0; i < measures.Count; i++)
                {
                    Double mEntry = measures[i].Value;

                    // The line runs from len1 to len2 in Y at x equal to the position, transformed
                    // by mat.
                    Line3 li3 = new Line3(mat.MultPoint(new Vector3(mEntry, len1, height)), mat.MultPoint(new Vector3(mEntry, len2, height)));

                    // The same width choice as in the ray branch: a fixed first beam uses the left
                    // width and a fixed last beam uses the right width.
                    if (i == 0 && mFixStart)
                    {
                        li3.p1.Tag = new Vector3(0, mBeamWidthLeft, mBeamHeight);
                    }
                    else if (i == i_maxC && mFixEnd)
                    {
                        li3.p1.Tag = new Vector3(0, mBeamWidthRight, mBeamHeight);
                    }
                    else
                    {
                        li3.p1.Tag = new Vector3(0, mBeamWidth, mBeamHeight);
                    }

                    lis.Add(li3);
                }
            }
            return lis;
        }

    }
    #endregion  // class ParamFieldDivider

    #region ParamDivideVariable
    /// <summary>
    /// Divides the field into equal gaps close to a requested spacing and reports the stretched
    /// spacing back through AxisMeasure.
    /// </summary>
    [Serializable]
    public class ParamDivideVariable : ParamFieldDivider, ISerializable
    {
        /// <summary>
        /// Requested spacing; GetAxisDists uses it as the target and writes the spacing it actually
        /// uses into mAxisMeasure.
        /// </summary>
        public Double mAboutAxisMeasure = 0.75;

        public ParamDivideVariable()
        {
        }
        /// <summary>
        /// Sets only the border values; all other fields keep their initializers.
        /// </summary>
        public ParamDivideVariable(double borderAxisMeasureBegin, double borderAxisMeasureEnd, bool useBorderMeasures)
        {
            this.borderAxisMeasureBegin = borderAxisMeasureBegin;
            this.borderAxisMeasureEnd = borderAxisMeasureEnd;
            this.useBorderMeasures = useBorderMeasures;
        }
        #region ISerializable overrides
        public ParamDivideVariable(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // AboutAxisMeasure is required; a stream without it makes GetValue throw.
            mAboutAxisMeasure = (Double)info.GetValue("AboutAxisMeasure", typeof(Double));
        }
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("AboutAxisMeasure", mAboutAxisMeasure);
        }
		#endregion

        /// <summary>
        /// Copies the base fields through Copy and then the requested spacing.
        /// </summary>
        public override object Clone()
        {
            ParamDivideVariable pRv = new ParamDivideVariable();
            Copy(pRv, this);
            pRv.mAboutAxisMeasure = mAboutAxisMeasure;
            return pRv;
        }
        public override eDivideType DivideType
        {
            get
            {
                return eDivideType.between_variable;
            }
        }
        /// <summary>
        /// The setter stores the request in both fields. The getter returns mAxisMeasure, which
        /// after GetAxisDists holds the actual spacing rather than the request.
        /// </summary>
        public override double AxisMeasure
        {
            get
            {
                return base.AxisMeasure;
            }
            set
            {
                mAboutAxisMeasure = value;
                base.AxisMeasure = value;
            }
        }
        /// <summary>
        /// Example with start 0, end 4, both ends fixed, widths 0.1, rotation 0 and spacing 0.75:
        /// the first axis is 0.05 and the end is 3.95, so maxLen is 3.9. That gives ceil(5.2)=6
        /// gaps of 0.65, inner axes at 0.7, 1.35, 2.0, 2.65 and 3.3, and the end axis at 3.95, for
        /// 7 axes in total.
        /// </summary>
        public override DoubleCollection GetAxisDists()
        {
            DoubleCollection dcolRv = new DoubleCollection();
            // Restores the request first, so the stretched value from an earlier call is not
            // reused as the target.
            mAxisMeasure = mAboutAxisMeasure;

            // Projected-width factor; a cosine of 1 leaves the widths as they are.
            Double rWidth = Util.Cos(mBeamRotX);
            //=========================================================
            // Ermitteln 1.Balken- und letzte Balken-Position
            //=========================================================
            Double minWidth = mBeamWidth;
            Double a1 = mAboutAxisMeasure;

            Double auxMeasure1 = mStartPos;
            // A fixed start beam is centred half its (projected) width inside the start, and that
            // centre becomes the first position.
            if (mFixStart)
            {
                auxMeasure1 += 0.5 * mBeamWidthLeft/rWidth;
                dcolRv.Add(auxMeasure1);
            }
            else
            {
                // An unfixed start extends the span half an inner width before the start, so the
                // first inner axis lands one gap past that point.
                auxMeasure1 -= 0.5 * mBeamWidth;
            }
            Double auxMeasure2 = mEndPos;
            if (mFixEnd)
            {
                auxMeasure2 -= 0.5 * mBeamWidthRight/rWidth;
            }
            else
            {
                auxMeasure2 += 0.5 * minWidth;
            }
            // The span that is divided into gaps; if it is smaller than one beam width, the list
            // is returned with at most the fixed start axis.
            Double maxLen = auxMeasure2 - auxMeasure1;
            if (maxLen < minWidth)
            {
                return dcolRv;
            }
            // Border axes shrink the span on each side, and the gaps are laid out from the begin
            // border axis onward.
            if (useBorderMeasures)
            {
                if (borderAxisMeasureBegin > 0.001)
                {
                    auxMeasure1 += borderAxisMeasureBegin;
                    // Stops when the begin border axis would lie past the end border axis.
                    if (auxMeasure1 > auxMeasure2 - borderAxisMeasureEnd) return dcolRv;
                    dcolRv.Add(auxMeasure1);
                    maxLen -= borderAxisMeasureBegin;
                    if (maxLen < minWidth) return dcolRv;
                }
                if (borderAxisMeasureEnd > 0.001)
                {
                    maxLen -= borderAxisMeasureEnd;
                    if (maxLen < minWidth) return dcolRv;
                }
            }
            //=========================================================
            // AbstandsBetrag oder über Anzahl?
            //=========================================================
            int i_Cnt = (int)mCntSep;
            // A requested count is used once and cleared, so every later call derives the gap
            // count from the spacing.
            mCntSep = 0.00;
            Double a2 = a1;
            // Turns a requested beam count into a gap count by removing the fixed and border axes
            // added separately. For example, 3 beams with both ends fixed give 2 gaps and a single
            // inner axis, so the result holds 3 axes.
            if (i_Cnt > 0)
            {
                i_Cnt++;
                if (mFixStart)
                {
                    i_Cnt--;
                }
                if (mFixEnd)
                {
                    i_Cnt--;
                }
                if (useBorderMeasures)
                {
                    if (borderAxisMeasureBegin > 0.001)
                    {
                        i_Cnt--;
                    }
                    if (borderAxisMeasureEnd > 0.001)
                    {
                        i_Cnt--;
                    }
                }
            }
            else
            {
                // Example: span 3.0 with requested spacing 0.75 gives 4 gaps, an actual spacing of
                // 0.75, and 3 inner axes.
                i_Cnt = (int)System.Math.Ceiling(maxLen / mAboutAxisMeasure);
            }
            // The gaps are equal: for example, maxLen 3.9 split into 6 gives 0.65, which
            // AxisMeasure then reports.
            if (i_Cnt >= 1)
            {
                a2 = maxLen / i_Cnt;
                // UPDATE: for dispaly in dialogbox
                mAxisMeasure = a2;

                // j runs from 1 to i_Cnt-1, because the span's two end points are added as the
                // start, border or end axes.
                for (int j = 1; j < i_Cnt; j++)
                {
                    Double auxMeasure3 = auxMeasure1 + j * a2;
                    dcolRv.Add(auxMeasure3);
                }
            }
            // The end border axis sits a fixed distance before the end position, not on the gap
            // grid.
            if (useBorderMeasures && borderAxisMeasureEnd > 0.001)
            {
                Double a3 = auxMeasure2 - borderAxisMeasureEnd;
                dcolRv.Add(a3);
            }

            // The fixed end beam sits half its projected width inside the field end.
            if (mFixEnd)
            {
                dcolRv.Add(auxMeasure2);
            }

            // Records how many axes were produced.
            mCntBeams = dcolRv.Count;
            return dcolRv;
        }
    }
    #endregion  // class ParamDivideVariable

    #region ParamDivideInvariable
    /// <summary>
    /// Places beams at a fixed spacing and shifts the whole row so the leftover falls at the start,
    /// middle or end.
    /// </summary>
    [Serializable]
    public class ParamDivideInvariable : ParamFieldDivider, ISerializable
    {
        /// <summary>
        /// Copied and serialized, but GetAxisDists spaces the beams by AxisMeasure, that is
        /// mAxisMeasure.
        /// </summary>
        public Double mAboutAxisMeasure = 0.75;

        /// <summary>
        /// Chooses where the leftover space goes: none is added before the first axis for Start,
        /// half for Middle and all of it for End.
        /// </summary>
        public eParts mSetParts = eParts.Middle;

        public ParamDivideInvariable()
        {
        }
        #region ISerializable überschreiben
        /// <summary>
        /// AboutAxisMeasure and SetParts are both required in the stream.
        /// </summary>
        public ParamDivideInvariable(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            mAboutAxisMeasure = (Double)info.GetValue("AboutAxisMeasure", typeof(Double));
            mSetParts = (eParts)info.GetValue("SetParts", typeof(eParts));
        }
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("AboutAxisMeasure", mAboutAxisMeasure);
            info.AddValue("SetParts", mSetParts);
        }
        #endregion

        public override object Clone()
        {
            ParamDivideInvariable pRv = new ParamDivideInvariable();
            Copy(pRv, this);
            pRv.mAboutAxisMeasure = mAboutAxisMeasure;
            pRv.mSetParts = mSetParts;
            return pRv;
        }
        public override eDivideType DivideType
        {
            get
            {
                return eDivideType.between_invariable;
            }
        }
        /// <summary>
        /// Example with start 0, end 4, both ends fixed, widths 0.1, spacing 0.75, Middle and count
        /// 0: the span is 3.9, floor gives 5 gaps using 3.75 and leaving 0.15, and the row shifts
        /// by 0.075. The axes are 0.125, 0.875, 1.625, 2.375, 3.125 and 3.875.
        /// </summary>
        public override DoubleCollection GetAxisDists()
        {
            DoubleCollection dcolRv = new DoubleCollection();

            Double rWidth = Util.Cos(mBeamRotX);
            Double auxMeasure1 = mStartPos;
            if (mFixStart)
            {
                // Fixed ends use the left and right widths.
                auxMeasure1 += 0.5 * mBeamWidthLeft / rWidth;
            }
            Double auxMeasure2 = mEndPos;
            if (mFixEnd)
            {
                auxMeasure2 -= 0.5 * mBeamWidthRight / rWidth;
            }

            // A usable span shorter than 1 yields no axes at all, not even fixed edge beams.
            if (auxMeasure2 - auxMeasure1 < 1) return dcolRv;

            //=========================================================
            // Abstand /Anzahl /Sonderregel
            //=========================================================
            int i_Cnt = (int)mCntBeams;
            Double spaceWidth = auxMeasure2 - auxMeasure1;

            // With no beam count set, the gap count is the number of whole spacings that fit,
            // rounded down.
            if (i_Cnt < 1)
            {
                i_Cnt = (int)(spaceWidth / AxisMeasure);
            }
            else
            {
                // A beam count becomes a gap count by adding one gap and removing one for each
                // fixed end axis. If count times spacing exceeds the span, the leftover is
                // negative and the shift moves the row backward.
                i_Cnt++;
                if (mFixStart)
                {
                    i_Cnt--;
                }
                if (mFixEnd)
                {
                    i_Cnt--;
                }
            }
            // The leftover space is the span minus the gaps; the switch decides how much of it
            // goes before the first axis.
            Double usedWidth = AxisMeasure * i_Cnt;
            Double a4 = spaceWidth - usedWidth;
            Double a5 = 0;
            switch (mSetParts)
            {
                case eParts.Start:
                    a5 = 0;
                    break;
                case eParts.Middle:
                    a5 = 0.5 * a4;
                    break;
                case eParts.End:
                    a5 = a4;
                    break;
            }
            // The fixed start axis moves with the shift too, so with Middle or End it no longer
            // sits flush at the edge.
            auxMeasure1 = auxMeasure1 + a5;

            if (mFixStart)
            {
                dcolRv.Add(auxMeasure1);
            }

            // The inner axes follow the fixed spacing from the shifted start.
            if (i_Cnt > 1)
            {
                for (int j = 1; j < i_Cnt; j++)
                {
                    Double auxMeasure3 = auxMeasure1 + j * AxisMeasure;
                    dcolRv.Add(auxMeasure3);
                }
            }
            if (mFixEnd)
            {
                // The end axis lies exactly i_Cnt spacings past the shifted start.
                dcolRv.Add(auxMeasure1 + i_Cnt * AxisMeasure);
            }

            // Storing the count makes later calls use count mode; feeding this count back yields
            // the same gap count for any combination of fixed ends.
            mCntBeams = dcolRv.Count;
            return dcolRv;
        }
    }
    #endregion  // class ParamDivideInvariable




}
