/*
 * Computes the axis positions of evenly spaced beams across a dormer field between a start and an
 * end position. DormerCntBeams holds the beam settings, and Copy moves them between instances.
 * DormerAboutCntBeams adds a target spacing, clones itself through Copy plus that spacing, and
 * overrides GetAxisDists. GetAxisDists reads mCntSep as a requested beam count, then overwrites
 * mCntSep, mCntBeams and mAxisMeasure with the result, so callers should read those fields only
 * after the call.
 */
using Torvolio.CyCore;
using Torvolio.CyMath; // Util
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Roof.RoofStructures;
using Torvolio.CyRoof;

namespace ae
{
	class DormerCntBeams
	{
		public double mCntSep;
		public double mCntBeams;
		public double mSuppHeight;
		public double mOverhang1;
		public double mOverhang2;
		public double mStartPos;
		public double mAngleZ;
		public RayXYZArray mAxisCol;

		/// <summary>
		/// Copies the base settings only; Clone copies mAboutAxisMeasure itself afterwards.
		/// </summary>
		protected void Copy( DormerCntBeams pDes, DormerCntBeams pSrc )
		{
			pDes.mPlaneIsOnTop = pSrc.mPlaneIsOnTop;
			pDes.mBeamOrientation = pSrc.mBeamOrientation;
			pDes.mMaterial = pSrc.mMaterial;
			pDes.mFixStart = pSrc.mFixStart;
			pDes.mFixEnd = pSrc.mFixEnd;
			pDes.mCntSep = pSrc.mCntSep;
			pDes.mBeamWidth = pSrc.mBeamWidth;
			pDes.mBeamHeight = pSrc.mBeamHeight;
			pDes.mAxisMeasure = pSrc.mAxisMeasure;
			pDes.mStartPos = pSrc.mStartPos;
			pDes.mEndPos = pSrc.mEndPos;
			pDes.mAxisCol = pSrc.mAxisCol;
			pDes.mCntBeams = pSrc.mCntBeams;
			pDes.mAngleZ = pSrc.mAngleZ;
			pDes.mSuppHeight = pSrc.mSuppHeight;
			pDes.mOverhang1 = pSrc.mOverhang1;
			pDes.mOverhang2 = pSrc.mOverhang2;
			pDes.mBeamOrientation = pSrc.mBeamOrientation;
		}

		public bool mPlaneIsOnTop = true;
		public eBeamOrientation mBeamOrientation = eBeamOrientation.right_angeled;
		public string mMaterial = "NH S 10";
		public bool mFixStart = true;
		public bool mFixEnd = true;
		public double mBeamWidth = 0.1;
		public double mBeamHeight = 0.2;
		public double mEndPos = 4.0; // counted to roof inner right face
		protected double mAxisMeasure = 0.75;
		public double AxisMeasure
		{
			get{ return mAxisMeasure; }
			set{ mAxisMeasure = value; }
		}

		/// <summary>
		/// The base version returns null; axis positions come only from an override.
		/// </summary>
		public virtual DoubleCollection GetAxisDists()
		{
			return null;
		}

		/// <summary>
		/// This is the width of the field; setting it keeps mStartPos and moves mEndPos.
		/// </summary>
		public double Fieldbroad
		{
			get{ return mEndPos - mStartPos; }
			set{ mEndPos = mStartPos + value; }
		}
	}

	class DormerAboutCntBeams : DormerCntBeams
	{
		public double mAboutAxisMeasure = 0.75;

		public DormerAboutCntBeams() {}

		public DormerAboutCntBeams Clone()
		{
			DormerAboutCntBeams r = new DormerAboutCntBeams();
			Copy( r, this );
			r.mAboutAxisMeasure = mAboutAxisMeasure;
			return r;
		}


		public override DoubleCollection GetAxisDists()
		{
			DoubleCollection axisCol = new DoubleCollection();

			mAxisMeasure = mAboutAxisMeasure;
			double width = mBeamWidth;
			double aboutAxisMeasure = this.mAboutAxisMeasure;
			double sp = mStartPos;
			// A fixed start beam sits half a beam width inside the start; otherwise the span
			// widens by half a width and no beam is placed there.
			if( mFixStart )
			{
				sp += 0.5 * width;
				axisCol.Add( sp );
			}
			else
				sp -= 0.5 * width;

			double ep = mEndPos;
			if( mFixEnd )
				ep -= 0.5 * width;
			else
				ep += 0.5 * width;

			double len = ep - sp;
			// Spans under one unit keep only the fixed start beam, if there is one; the fixed end
			// beam is not added.
			if( len < 1.0 )
			{
				mCntSep = 0;
				mCntBeams = axisCol.Count;
				return axisCol;
			}

			// Anzahl Lücken/Zwischenpunkte
			int cnt = (int) mCntSep;
			mCntSep = 0;

			double div = aboutAxisMeasure;
			// A requested count counts beams: with both ends fixed, mCntSep 3 gives 2 gaps and one
			// inner beam, 3 beams in all. Without a request the gap count rounds up: start 0, end
			// 4, width 0.1, both ends fixed gives len 3.9, ceil(3.9/0.75)=6 gaps of 0.65, and
			// beams at 0.05, 0.7 through 3.3, then 3.95.
			if( cnt > 0 )
			{
				cnt++;
				if( mFixStart ) cnt--;
				if( mFixEnd ) cnt--;
			}
			else
				cnt = (int) System.Math.Ceiling( len / mAboutAxisMeasure );

			if( cnt > 1 )
			{
				div = len / cnt;
				mAxisMeasure = div;
				for( int i = 1; i < cnt; i++ )
				{
					double pos = sp + i * div;
					axisCol.Add( pos );
				}
			}

			if( mFixEnd )
				axisCol.Add( ep );

			mCntBeams = axisCol.Count;
			return axisCol;
		}
	}
}
