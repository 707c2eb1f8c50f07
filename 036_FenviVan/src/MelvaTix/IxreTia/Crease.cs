/*
 * Models one roof crease of a section profile. It holds the crease's layer position, eave data,
 * battens, hall purlins, tie pieces, eave board, sheet cladding variants and an optional second
 * roof layer, and it draws 2D section outlines of rafters, purlins and that second layer from
 * them. Geometry helpers turn pitch, layer distance, overhang and purlin plumb distances into
 * heights and ground distances. The Adjust methods solve a new pitch from an edited height, and
 * ComputeAfterCreaseRotation then re-derives the eave, the projection or the inferior purlin.
 * Neighbouring creases are reached through ParentSection.RoofCreases by index, so many results
 * depend on this crease's position in that list. State moves between objects through CopyValues,
 * through the serialization constructor and GetObjectData, and through the dialog defaults in
 * ReadDefaults and WriteDefaults.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Serialization;
using Torvolio.PrilaZo.Attributes;

using Torvolio.PrilaZo.Configuration;

using Torvolio.CyNcStruct.Lib3D;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.CySolid;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

using Torvolio.CyRoof;


using Torvolio.CaltaRa.Elements.Roof;

using FenviVan.MelvaTix.Elements.Roof;

using Util = Torvolio.CyMath.Util;

namespace FenviVan.MelvaTix.IxreTia
{
	/// <summary>
	/// Serializable roof crease that extends RoofCrease with section-profile geometry. Its private
	/// fields travel through GetObjectData and the serialization constructor under fixed string
	/// keys, so renaming a key stops streams that hold the old key from being read.
	/// </summary>
	[Serializable()]	
	[ClassVersion(100)]
	public class Crease : RoofCrease
	{
		/// <summary>
		/// Horizontal position of the crease's cut point. Together with LayerHeight and Pitch it
		/// fixes the height there: LayerHeight + tan(Pitch)·LayerDistance.
		/// </summary>
		private double						mLayerDistance;
		/// <summary>
		/// Height of the crease line at x = 0. The line through (0, LayerHeight) at the pitch is
		/// the top rafter edge that CreateRafterView draws.
		/// </summary>
		private double						mLayerHeight;
		/// <summary>
		/// Backing value of the overridden EavesHeight. ComputeEaveByRefPoint,
		/// MoveInfPurlinSuppHeight and CalcOverhangOnEaveMove change it.
		/// </summary>
		private double						mEavesHeight;
		/// <summary>
		/// Horizontal length of the crease. The ridge end sits at LayerDistance + SectionWidth in
		/// the rafter outline and in the rotation points.
		/// </summary>
		private double						mSectionWidth;
		/// <summary>
		/// Rise over SectionWidth. Only ComputeHeight writes it, and it is stored with the object;
		/// SectionHeight computes the same quantity on every read instead.
		/// </summary>
		private double						mProjectionHeight;
		/// <summary>
		/// When set, GetSuppHeight derives purlin support heights from EavesHeight and Overhang
		/// instead of from GetHeightAboutWall or LayerHeight.
		/// </summary>
		private bool						mEavesHeightFix;
		/// <summary>
		/// Says whether the height at the wall comes from the previous crease's first purlin.
		/// GetHeightAboutWall clears it when the previous crease has no purlin to create.
		/// </summary>
		private bool						mWithGarretRoofPurlin;
		private Battens						mBattens;
		private HallPurlins					mHallPurlins;
		/// <summary>
		/// Cladding settings. SetSheetProfileDataType switches Create on one of the three kinds,
		/// and CurrentSheetProfileData returns the first kind with Create set.
		/// </summary>
		private TrapezProfileData			mTrapezCladding;
		private EavesBoard					mEavesBoard;
		private TiePieceCollection			mTiePieces;
		/// <summary>
		/// Linked crease reference. CopyValues and GetObjectData leave it out, so copies and
		/// deserialized objects start without it.
		/// </summary>
		private Crease						mJointedCrease;
		/// <summary>
		/// Crease of the second roof layer. GetDoubleSurfaces and GetDoubleCreaseMatrix read from
		/// it; it is neither copied nor serialized here.
		/// </summary>
		private CyRoofCreaseBase			mDoubleRoofCreaseReference;
		private CyRoofCreaseBase			mDoubleRoofCreaseReferenceBottom;
		/// <summary>
		/// Cache for the matrix of mDoubleRoofCreaseReference, filled by the first
		/// GetDoubleCreaseMatrix call that finds a reference.
		/// </summary>
		private Matrix34					mDoubleCreaseMatrix;
		private CorrugatedSheetCladdingData	mCorrugatedSheetCladding;
		private StandingSeamData			mStandingSeamCladding;
		/// <summary>
		/// The flag switches on the trimmed rafter outline and CreateDoubleRoofView. Width, height,
		/// distance, cut projection and ground distance size and place the second layer; their
		/// fallbacks are rafter width, rafter height, batten roof distance, 0.0 and 0.5.
		/// </summary>
		private bool						mWithDoubleRoof;
		private double						mDoubleRoofWidth;
		private double						mDoubleRoofHeight;
		private double						mDoubleRoofDistance;
		private double						mDoubleRoofCutProjection;
		private double						mDoubleRoofGroundDistance;
		/// <summary>
		/// Arbitrary caller object. CopyValues gives the copy the same reference, and GetObjectData
		/// does not write it.
		/// </summary>
		private object						mTag;
		private const int					CurrentClassVersion = 100;
		/// <summary>
		/// Id of the matching crease in the parent roof shape. GetFasteningLines and
		/// GetWindZoneUnderPos look that crease up with it.
		/// </summary>
		private Guid						mBaseObjectReference = Guid.Empty;

		/// <summary>
		/// Builds a new crease for a section. The base constructor must have set up Rafter, because
		/// its width and height seed the second-layer size. mBattens must exist before
		/// Battens.RoofDistance is read for the layer distance.
		/// </summary>
		public Crease(Section parentSection) : base((RoofSection)parentSection)
		{
			// Overhang is set while mBattens is still null, so the overriding setter skips the
			// batten update here.
			Overhang				= 0;
			mBattens				= new Battens(this);
			mHallPurlins		= new HallPurlins(this);
            mTrapezCladding				= new TrapezProfileData();
			mCorrugatedSheetCladding	= new CorrugatedSheetCladdingData();
            mStandingSeamCladding = new StandingSeamData();
			mEavesBoard						= new EavesBoard();
			// The eave board needs its back link to this crease; CopyValues and
			// OnReconstructReferences restore the same link later.
			mEavesBoard.ParentCrease	= this;
			mTiePieces	= new TiePieceCollection();

			// These are the same fallbacks ReadDefaults uses when an option is missing, so a new
			// crease and one with empty defaults agree.
			mDoubleRoofWidth					= this.Rafter.Width;
			mDoubleRoofHeight				= this.Rafter.Height;
			mDoubleRoofDistance			= this.Battens.RoofDistance;
			mDoubleRoofCutProjection			= 0.0;
			mDoubleRoofGroundDistance			= 0.5;
		}

		/// <summary>
		/// Copy constructor used by Clone. Where the source held a null part, a new empty object
		/// takes its place, so later code can rely on each part being non-null.
		/// </summary>
		public Crease(Crease source) : base(source)
		{
			// Clones and re-parents every sub-object of source. It sets a part to null when the
			// source part is null, which is why the checks below follow.
			CopyValues(this, source);

			if (mBattens == null) 
			{
				mBattens = new Battens(this);
			}
			if (mTiePieces == null) 
			{
				mTiePieces = new TiePieceCollection();
			}
			if (mEavesBoard == null) 
			{
				mEavesBoard = new EavesBoard();
                mEavesBoard.ParentCrease = this;
			}
			if (mHallPurlins == null) 
			{
                mHallPurlins = new HallPurlins(this);
			}
			if (mTrapezCladding == null) 
			{
				mTrapezCladding = new TrapezProfileData();
			}
			if (mCorrugatedSheetCladding == null) 
			{
				mCorrugatedSheetCladding = new CorrugatedSheetCladdingData();
			}
			if (mStandingSeamCladding == null) 
			{
				mStandingSeamCladding = new StandingSeamData();
			}
			
            // The cladding and hall purlin objects then take the source's values through their own
            // CopyValues, on top of the clones already made.
            if(source.mHallPurlins != null)
                mHallPurlins.CopyValues(source.mHallPurlins);
            if(source.mHallPurlins != null)
                mHallPurlins.CopyValues(source.mHallPurlins);
            if(source.mTrapezCladding != null)
                mTrapezCladding.CopyValues(source.mTrapezCladding);
            if(source.mCorrugatedSheetCladding != null)
                mCorrugatedSheetCladding.CopyValues(source.mCorrugatedSheetCladding);
            if(source.mStandingSeamCladding != null)
                mStandingSeamCladding.CopyValues(source.mStandingSeamCladding);
		}

        /// <summary>
        /// Rebuilds a crease from a stream. Required keys are read first and throw if absent. The
        /// double-roof block and the optional parts are read tolerantly, and any missing part ends
        /// up as a new default object.
        /// </summary>
        protected Crease(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
			mLayerDistance = (double)info.GetValue("LayerDistance", typeof(double));
			mLayerHeight = (double)info.GetValue("LayerHeight", typeof(double));
			mEavesHeight = (double)info.GetValue("EavesHeight", typeof(double));
			mSectionWidth = (double)info.GetValue("SectionWidth", typeof(double));
			mProjectionHeight = (double)info.GetValue("ProjectionHeight", typeof(double));
			mEavesHeightFix = (bool)info.GetValue("EavesHeightFix", typeof(bool));
			mWithGarretRoofPurlin = (bool)info.GetValue("WithGarretRoofPurlin", typeof(bool));
			// Battens are stored under the key "Lathing", matching GetObjectData.
			mBattens = (Battens)info.GetValue("Lathing", typeof(Battens));
			mEavesBoard = (EavesBoard)info.GetValue("EavesBoard", typeof(EavesBoard));
			mTiePieces = (TiePieceCollection)info.GetValue("TiePieces", typeof(TiePieceCollection));


            // A stream without the double-roof keys throws on the first missing key. The catch
            // swallows it, keeps the values read before that key and leaves the rest at false or
            // 0.
            try
            {
                mWithDoubleRoof = (bool)info.GetValue("WithDoubleRoof", typeof(bool));
                mDoubleRoofWidth = (double)info.GetValue("DoubleRoofWidth", typeof(double));
                mDoubleRoofHeight = (double)info.GetValue("DoubleRoofHeight", typeof(double));
                mDoubleRoofDistance = (double)info.GetValue("DoubleRoofDistance", typeof(double));
                mDoubleRoofCutProjection = (double)info.GetValue("DoubleRoofCutProjection", typeof(double));
                mDoubleRoofGroundDistance = (double)info.GetValue("DoubleRoofGroundDistance", typeof(double)); 
            }
            catch
            { 
            }


			// Optional parts are read only when the enumerator shows their key, so a missing key
			// causes no exception here.
			SerializationInfoEnumerator enumerator;
            enumerator = info.GetEnumerator();
			while(enumerator.MoveNext())
			{
				if(enumerator.Name == "HallPurlins")
				{
					mHallPurlins = (HallPurlins)info.GetValue("HallPurlins", typeof(HallPurlins));
				}
				if(enumerator.Name == "TrapezCladding")
				{
					mTrapezCladding = (TrapezProfileData)info.GetValue("TrapezCladding", typeof(TrapezProfileData));
				}
				if(enumerator.Name == "CorrugatedSheetCladding")
				{
					mCorrugatedSheetCladding = (CorrugatedSheetCladdingData)info.GetValue("CorrugatedSheetCladding", typeof(CorrugatedSheetCladdingData));
				}
			}

			// Any part not found above is replaced by a new empty object, keeping these parts
			// non-null after loading.
			if (mHallPurlins == null) 
			{
                mHallPurlins = new HallPurlins(this);
			}
			if (mTrapezCladding == null) 
			{
				mTrapezCladding = new TrapezProfileData();
			}
			if (mCorrugatedSheetCladding == null) 
			{
				mCorrugatedSheetCladding = new CorrugatedSheetCladdingData();
			}

            // Standing seam data is read only when the library reports class version 100 or higher
            // for this type. A missing key or a lower version gives a new empty object.
            if (Torvolio.PrilaZo.Serialization.Util.GetCurrentClassVersion(GetType().FullName) >= 100)
            {
                try
                {
                    mStandingSeamCladding = (StandingSeamData)info.GetValue("StandingSeamCladding", typeof(StandingSeamData));
                }
                catch
                {
                    mStandingSeamCladding = new StandingSeamData();
                }
            }
            else 
            {
                mStandingSeamCladding = new StandingSeamData();
            }


			// Required key: GetValue throws when it is absent, and the crease is then not built.
			mBaseObjectReference = (Guid)info.GetValue("BaseObjectReference", typeof(Guid));
        }
		/// <summary>
		/// Deep copy through the copy constructor, so sub-objects such as battens and tie pieces
		/// are cloned rather than shared.
		/// </summary>
		public override object Clone()
		{
			return new Crease(this);
		}

        /// <summary>
        /// Loads dialog defaults into this crease and its sub-objects. With a null category only
        /// the base defaults are read. Always returns true.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.ReadDefaults(eventArgs);
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category != null)
            {
                Battens.ReadDefaults(eventArgs);
                // Runs after the batten defaults, so the batten projection follows this crease's
                // Overhang instead of the stored default.
                Battens.ProjectionAbout = Overhang;

                EavesBoard.ReadDefaults(eventArgs);

                // Makes sure one tie piece exists. It is marked not to create before its defaults
                // are read, so its final Create state comes from those defaults if they set it.
                if (TiePieces.Count == 0)
                {
                    this.TiePieces.Add(new TiePiece(this, eTiePieceType.eCollarBeam));
                }
                this.TiePieces[0].Create = false;
                TiePieces[0].ReadDefaults(eventArgs);

                // Each double-roof option falls back when it is missing or holds null. A stored
                // value of another type makes the cast throw.
                CyConfigOption option = category.Options["mWithDoubleRoof"];
                if (option != null && option.Value != null)
                {
                    this.mWithDoubleRoof = (bool)option.Value;
                }
                else
                {
                    this.mWithDoubleRoof = false;
                }

                option = category.Options["mDoubleRoofWidth"];
                if (option != null && option.Value != null)
                {
                    this.mDoubleRoofWidth = (double)option.Value;
                }
                else
                {
                    this.mDoubleRoofWidth = this.Rafter.Width;
                }
                option = category.Options["mDoubleRoofHeight"];
                if (option != null && option.Value != null)
                {
                    this.mDoubleRoofHeight = (double)option.Value;
                }
                else
                {
                    this.mDoubleRoofHeight = this.Rafter.Height;
                }

                option = category.Options["mDoubleRoofDistance"];
                if (option != null && option.Value != null)
                {
                    this.mDoubleRoofDistance = (double)option.Value;
                }
                else
                {
                    this.mDoubleRoofDistance = this.Battens.RoofDistance;
                }

                option = category.Options["mDoubleRoofCutProjection"];
                if (option != null && option.Value != null)
                {
                    this.mDoubleRoofCutProjection = (double)option.Value;
                }
                else
                {
                    this.mDoubleRoofCutProjection = 0.0;
                }
                option = category.Options["mDoubleRoofGroundDistance"];
                if (option != null && option.Value != null)
                {
                    this.mDoubleRoofGroundDistance = (double)option.Value;
                }
                else
                {
                    this.mDoubleRoofGroundDistance = 0.5;
                }
			}
			return true;
		}
		
		/// <summary>
		/// Counterpart of ReadDefaults. It writes the sub-object defaults and the six double-roof
		/// values under the same option names, and for tie pieces only the first one. Always
		/// returns true.
		/// </summary>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
            base.WriteDefaults(eventArgs);
            CyConfigCategory category = eventArgs.ConfigCategory;
			if (category != null)
			{
                Battens.WriteDefaults(eventArgs);

                EavesBoard.WriteDefaults(eventArgs);

                if (TiePieces.Count > 0)
                    TiePieces[0].WriteDefaults(eventArgs);

                CyConfigOption option;

                // Each name is looked up with the indexer and true, and a value is written only
                // when that lookup yields an option.
                option = category.Options["mWithDoubleRoof", true];
                if (option != null)
                    option.Value = this.mWithDoubleRoof;
                option = category.Options["mDoubleRoofWidth", true];
                if (option != null)
                    option.Value = this.mDoubleRoofWidth;
                option = category.Options["mDoubleRoofHeight", true];
                if (option != null)
                    option.Value = this.mDoubleRoofHeight;
                option = category.Options["mDoubleRoofDistance", true];
                if (option != null)
                    option.Value = this.mDoubleRoofDistance;
                option = category.Options["mDoubleRoofCutProjection", true];
                if (option != null)
                    option.Value = this.mDoubleRoofCutProjection;
                option = category.Options["mDoubleRoofGroundDistance", true];
                if (option != null)
                    option.Value = this.mDoubleRoofGroundDistance;
            }
			return true;
		}

		/// <summary>
		/// Writes the keys the serialization constructor reads, so key names must stay in step
		/// between the two. The double-roof references, the cached matrix, the jointed crease and
		/// Tag are not written.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
            base.GetObjectData(info, context);
            info.AddValue("LayerDistance", mLayerDistance);
			info.AddValue("LayerHeight", mLayerHeight);
			info.AddValue("EavesHeight", mEavesHeight);
			info.AddValue("SectionWidth", mSectionWidth);
			info.AddValue("ProjectionHeight", mProjectionHeight);
			info.AddValue("EavesHeightFix", mEavesHeightFix);
			info.AddValue("WithGarretRoofPurlin", mWithGarretRoofPurlin);
			info.AddValue("Lathing", mBattens);
			info.AddValue("HallPurlins", mHallPurlins);
			info.AddValue("TrapezCladding", mTrapezCladding);
			info.AddValue("CorrugatedSheetCladding", mCorrugatedSheetCladding);
			info.AddValue("StandingSeamCladding", mStandingSeamCladding);
			info.AddValue("EavesBoard", mEavesBoard);
			info.AddValue("TiePieces", mTiePieces);

			info.AddValue("BaseObjectReference", mBaseObjectReference);
            info.AddValue("WithDoubleRoof", mWithDoubleRoof);
            info.AddValue("DoubleRoofCutProjection", mDoubleRoofCutProjection);
            info.AddValue("DoubleRoofDistance", mDoubleRoofDistance);
            info.AddValue("DoubleRoofHeight", mDoubleRoofHeight);
            info.AddValue("DoubleRoofWidth", mDoubleRoofWidth);
            info.AddValue("DoubleRoofGroundDistance", mDoubleRoofGroundDistance);  
		}

		/// <summary>
		/// For the three handled values, switches on exactly one cladding kind and switches off the
		/// other two. Any other RoofCladdingType leaves all Create flags as they were. The three
		/// cladding objects must be non-null.
		/// </summary>
		public void SetSheetProfileDataType(RoofCladdingType t)
		{
			switch(t)
			{
				case RoofCladdingType.RCT_Trapezprofile:
				{
					mTrapezCladding.Create = true;
					mCorrugatedSheetCladding.Create = false;
                    mStandingSeamCladding.Create = false;
					break;
				}
				case RoofCladdingType.RCT_ProfiledSteelSheet:
				{
					mTrapezCladding.Create = false;
					mCorrugatedSheetCladding.Create = true;
                    mStandingSeamCladding.Create = false;
					break;
				}
                case RoofCladdingType.RCT_StandingSeam:
                    {
                        mTrapezCladding.Create = false;
                        mCorrugatedSheetCladding.Create = false;
                        mStandingSeamCladding.Create = true;
                        break;
                    }
			}
		}

		/// <summary>
		/// Collects the non-null surfaces of the double-roof crease reference in index order. With
		/// no reference, or on any exception, the result is an empty list.
		/// </summary>
		public Poly3List		GetDoubleSurfaces						()
		{
			try
			{
				Poly3List pl	=	new Poly3List();

				if (mDoubleRoofCreaseReference != null)
				{
					int surfaceCount = mDoubleRoofCreaseReference.GetSurfaceCount();
					for (int i = 0; i < surfaceCount; i++)
					{
						CyRoofSurface s	=	mDoubleRoofCreaseReference.GetSurface(i);
						if (s != null)
						{
							pl.Add(s);
						}
					}
				}

				return pl;
			}
			catch
			{
				return new Poly3List();
			}
		}

		/// <summary>
		/// Computes the double-roof crease matrix on first use and caches it, and each call returns
		/// a new Matrix34 built from the cache. Returns null when there is neither a reference nor
		/// a cached matrix, and on error, which is logged.
		/// </summary>
		public Matrix34 		GetDoubleCreaseMatrix					()
		{
			try
			{
				if(mDoubleCreaseMatrix == null)
				{
					if (mDoubleRoofCreaseReference != null)
					{
						mDoubleCreaseMatrix	=	mDoubleRoofCreaseReference.ComputeMatrix();
					}
					else
					{
						return null;
					}
				}
				return new Matrix34(mDoubleCreaseMatrix);
			}
			catch(Exception e)
			{
				Logging.Log(this,"GetMatrix",e.Message, LoggingType.eError);
				return null;
			}
		}

		/// <summary>
		/// Intersects the line through p1 and p2 with this crease's plane. The plane passes through
		/// the origin of GetMatrix, and its normal is the matrix's local z axis. Any exception
		/// gives null.
		/// </summary>
		public Vector3			GetIntersectionPoint					(Vector3 p1, Vector3 p2)
		{
			try
			{
				Matrix34	matrix	= 	GetMatrix();

				Vector3		point	=	Vector3.IntersectionLinePlane(p1, p2, matrix.Origin, 
					matrix.MultNormalNotNormalize(new Vector3(0.0f, 0.0f, 1.0f)));

				return point;
			}
			catch
			{
				return null;
			}
		}

        /// <summary>
        /// Builds the rectangular hole that the window's trimmer framing needs, in the crease's
        /// local x/y plane. Without timber replacement properties the base result is used.
        /// Otherwise the window centre is mapped into local coordinates and the rectangle is grown
        /// by trimmer spacing, joist width and per-side deltas.
        /// </summary>
        public override Poly3 GetReplacementPoly(Matrix34 M, Matrix34 MInv, Torvolio.CaltaRa.Elements.BaseRoofWindow win)
        {
            try
            {
                TimberReplacementProperties timberReplProps = win.Properties.GetTypedObject(typeof(TimberReplacementProperties)) as TimberReplacementProperties;

                if (timberReplProps == null)
                {
                    return base.GetReplacementPoly(M, MInv, win);
                }

                double woodWidth = timberReplProps.TrimmerJoistWidth; 
                double woodHeight = timberReplProps.TrimmerJoistHeight;
                double woodSpace = timberReplProps.TrimmerJoistDistance;

                // With this option the trimmer size follows the crease's cut wood dimensions
                // instead of the entered joist width and height.
                if (timberReplProps.TrimmerJoistRafterHeight)
                {
                    woodWidth = win.ParentRoofCrease.GetWoodDimension(RoofComponentType.eCut, false);
                    woodHeight = win.ParentRoofCrease.GetWoodDimension(RoofComponentType.eCut, true);
                }

                double deltaDown1, deltaDown2, deltaUp1, deltaUp2;
                // GetTrimmerSpaces fills the four side extensions. The joist distance is then
                // added at top and bottom, and the packed piece distance at the two sides.
                GetTrimmerSpaces(win, woodHeight, out deltaDown1, out deltaDown2, out deltaUp1, out deltaUp2);

                deltaUp1 += timberReplProps.TrimmerJoistDistance;
                deltaUp2 += timberReplProps.TrimmerJoistDistance;
                deltaDown1 += timberReplProps.PackedPieceDistanceSides;
                deltaDown2 += timberReplProps.PackedPieceDistanceSides;
                

                // The window origin is lowered by the crease level before the inverse matrix maps
                // it into crease-local coordinates.
                Vector3 windowPos = new Vector3(win.Transformation.Matrix.Origin);
                windowPos.z -= win.ParentRoofCrease.GetLevelZ();
                Vector3 pos = MInv.MultPoint(windowPos);


                double woodDistance = woodSpace;

                //Calculate the window holes for replacement
                double w = win.Width / 2.0f + woodDistance;
                // Half sizes are w = Width/2 + spacing and h = Height/2 + spacing + joist width.
                // For a 0.78 × 1.18 window with spacing 0.02 and width 0.08, w = 0.41 and h = 0.69
                // before the side deltas.
                double h = win.Height / 2.0f + woodDistance + woodWidth;

                Poly3 p = new Poly3();

                // Corners run lower left, lower right, upper right, upper left, in local x/y with
                // z = 0. MoveHoleCoordinatesNearRafter relies on this order: points 0 and 3 are
                // the left side, points 1 and 2 the right.
                Vector3 p0 = new Vector3(pos.x - w - deltaDown1, pos.y - h - deltaUp2, 0);
                Vector3 p1 = new Vector3(pos.x + w + deltaDown2, pos.y - h - deltaUp2, 0);
                Vector3 p2 = new Vector3(pos.x + w + deltaDown2, pos.y + h + deltaUp1, 0);
                Vector3 p3 = new Vector3(pos.x - w - deltaDown1, pos.y + h + deltaUp1, 0);

                // With M null the corners stay in local coordinates;
                // ReplacementHoleMoveCoordinatesNearRafter calls it that way.
                if (M != null)
                {
                    p.Points.Add(M.MultPoint(p0));
                    p.Points.Add(M.MultPoint(p1));
                    p.Points.Add(M.MultPoint(p2));
                    p.Points.Add(M.MultPoint(p3));
                }
                else
                {
                    p.Points.Add(p0);
                    p.Points.Add(p1);
                    p.Points.Add(p2);
                    p.Points.Add(p3);
                }
                return p;
            }
            catch (Exception ex)
            {
                // On any exception the stack trace is logged and null is returned.
                Logging.Log(null, ex.StackTrace, LoggingType.eError);
                return null;
            }
        }

        /// <summary>
        /// Placement is left entirely to the base class.
        /// </summary>
        public override bool PlaceRoofWindow(Torvolio.CaltaRa.Elements.BaseRoofWindow win)
        {
        	return base.PlaceRoofWindow(win);
        }


        /// <summary>
        /// Widens a four-corner hole sideways so that each side reaches the nearest rafter face. It
        /// uses the rafter axis rays whose direction has no x component. The hole must be a Poly3
        /// with corners ordered as in GetReplacementPoly. Exceptions are logged, and the hole keeps
        /// whatever changes were already made.
        /// </summary>
        private void MoveHoleCoordinatesNearRafter(CyRoofSurface p, RayXYZArray rays)
        {
            try
            {
                Poly3 poly = p as Poly3;
                BBox3 dl = poly.GetBBox();
                double rafterWidth = this.Rafter.Width;

                RayXYZ ray1 = null;
                RayXYZ ray2 = null;
                for (int i = 0; i < rays.Rays.Count; i++)
                {
                    RayXYZ r = rays.Rays[i] as RayXYZ;
                    // Only rays with |Dir.x| ≤ 0.0001 count as rafter axes. ray1 is the array
                    // entry just before the first axis whose right face passes the hole's left
                    // side, so the left neighbour is found by array order.
                    if (Math.Abs(r.Dir.x) <= 0.0001)
                    {
                        // The tiny offsets settle cases where a rafter face coincides with a hole
                        // side. A right face exactly at min.x does not count as past it, while a
                        // left face exactly at max.x counts as beyond it.
                        double t = r.Org.x + 0.5 * rafterWidth - 0.00000001;
                        if (ray1 == null && t > dl.min.x && i > 0)
                        {
                            ray1 = rays.Rays[i - 1] as RayXYZ;
                        }

                        // ray2 is the first axis whose left face lies beyond the hole's right
                        // side, and the scan ends there.
                        t = r.Org.x - 0.5 * rafterWidth + 0.00000001;
                        if (ray2 == null && t > dl.max.x)
                        {
                            ray2 = r;
                            break;
                        }
                    }
                }
                // These are the gaps to the neighbouring rafter faces, never negative. Example:
                // rafter width 0.08, ray1 at x = 0.50, hole min.x = 0.60 gives d1 = 0.60 − 0.54 =
                // 0.06, so the left corners move to x = 0.54.
                double d1 = 0.0f;
                double d2 = 0.0f;
                if (ray1 != null)
                    d1 = Math.Max(0.0f, dl.min.x - (ray1.Org.x + 0.5 * rafterWidth));
                if (ray2 != null)
                    d2 = Math.Max(0.0, ray2.Org.x - 0.5 * rafterWidth - dl.max.x);

                // A gap of 0.0001 or less leaves that side in place.
                if (d1 > 0.0001f)
                {
                    poly.Points[0].x = dl.min.x - d1;
                    poly.Points[3].x = poly.Points[0].x;
                }
                if (d2 > 0.0001f)
                {
                    poly.Points[1].x = dl.max.x + d2;
                    poly.Points[2].x = poly.Points[1].x;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.eError);
            }
        }

        /// <summary>
        /// A hole with fewer than four points is first rebuilt from the window's replacement
        /// rectangle in local coordinates, using M = null and the inverse crease matrix; the hole's
        /// Tag must be the window. If it still has fewer than four points, it is left alone.
        /// </summary>
        protected override void ReplacementHoleMoveCoordinatesNearRafter(CyRoofSurface winHole, RayXYZArray locAxisRays)
        {
            try
            {
                if (winHole.Points.Count < 4)
                {
                    Matrix34 mInv = Matrix34.Invert(GetMatrix());
                    RoofCrease.ReplacementHoleAddEdges(this.GetReplacementPoly(null,
                        mInv, (winHole as Poly3W).Tag as Torvolio.CaltaRa.Elements.BaseRoofWindow), winHole);
                    if (winHole.Points.Count < 4)
                    {
                        return;
                    }
                }

                MoveHoleCoordinatesNearRafter(winHole, locAxisRays);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.eError);
            }
        }

        /// <summary>
        /// Does the same move without the rebuild step. Returns false only when an exception
        /// reaches this level.
        /// </summary>
        internal bool TryMoveHoleCoordinatesNearRafter(CyRoofSurface winHole, RayXYZArray locAxisRays)
        {
            try
            {
                MoveHoleCoordinatesNearRafter(winHole, locAxisRays);
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.eError);
                return false;
            }
        }



		/// <summary>
		/// Points battens, tie pieces, eave board and hall purlins back to this crease. It also
		/// clears a purlin list or a tie piece list that holds only one entry flagged not to be
		/// created, so such lists become empty.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			if (Battens != null)
			{
				Battens.ParentCrease	=	this;
			}

            if(TiePieces != null)
            {
                foreach (TiePiece t in TiePieces)
                {
                    t.ParentCrease	=	this;
                }
            }

			if (mEavesBoard != null)
			{
				mEavesBoard.ParentCrease		=	this;
			}
			if (Purlins != null && Purlins.Count == 1 && !(Purlins[0].ToCreate))
			{
				Purlins.Clear();
			}
			if (TiePieces != null && TiePieces.Count == 1 && !(TiePieces[0].Create))
			{
				TiePieces.Clear();
			}
			if (mHallPurlins != null)
			{
                mHallPurlins.ParentCrease = this;
			}
		}

		/// <summary>
		/// Start point of this crease, (LayerDistance, LayerHeight + LayerDistance·tan(Pitch)).
		/// With LayerDistance 2, LayerHeight 3 and a 45° pitch it is (2, 5). Any exception gives
		/// null.
		/// </summary>
		public 	Vector2			GetCreasePos					()
		{
			try
			{
				return	new Vector2(LayerDistance, LayerHeight + LayerDistance * Util.Tan(Pitch));
			}
			catch
			{
				return	null;
			}
		}

		/// <summary>
		/// Height of the crease line at x = 0. Verge creases return EavesHeight. The first crease,
		/// or a later one with WithGarretRoofPurlin, derives it from the supporting purlin; any
		/// other crease goes back from EavesHeight along the pitch. Errors show a message and give
		/// 0.
		/// </summary>
		public		virtual	double	GetHeightAboutWall			()
		{
			try
			{
				int id						=	ParentSection.RoofCreases.IndexOf(this);
				double angle			=	Pitch;
				double heightAboutWall	=	0.0f;
				double sA = Util.Cos(angle);

					if(IsVerge)
					{
						return EavesHeight;
					}
                    // Side effect: the flag is cleared whenever the previous crease has no purlin
                    // to create, so reading this height can change WithGarretRoofPurlin.
                    if (id != 0 && !((Crease)ParentSection.RoofCreases[id - 1]).IsPurlinGarret)
					{
						WithGarretRoofPurlin = false;
					}
					if (WithGarretRoofPurlin || id == 0)//With Garret Roof Purlin
					{
						TemplatePurlin p = null;
						if(id == 0)
						{
							p = ParentSection.InferiorPurlin;
						}
						else
						{
                            p = (((Crease)ParentSection.RoofCreases[id - 1]).Purlins[0]);
						}
                        double suppHeight	=	p.SuppHeight;
						double height		=	p.Size.y;
						double plumbDis		=	p.PlumbDis;
						double groundDist	=	p.GroundDist;
						double topPoint		=	0.0f;

						switch(p.LocationType)
						{
							case ePurlinLocationType.eOverPitch:
							default:
							{
								// An over-pitch purlin carries the rafter on its top face: plumb
								// distance over cos, plus support height and purlin height, minus
								// the rise across the ground distance. With support 2.5, height
								// 0.2, plumb 0.1, ground 1.0 at 45°: 0.1414 + 2.7 − 1.0 = 1.8414.
								double plumbDis2	=	plumbDis / Util.Cos(angle);
								topPoint			=	suppHeight + height - groundDist * Util.Tan(angle);
								heightAboutWall		=	plumbDis2 + topPoint;
								break;
							}
							case ePurlinLocationType.eOverPurlin: 
							{
								// Over-purlin placement leaves out the purlin's own height.
								heightAboutWall	=	suppHeight + plumbDis / Util.Cos(angle) - groundDist * Util.Tan(angle);
								break;
							}
						}
					}
					else
					{
						// Example: EavesHeight 3, pitch 30°, LayerDistance 1 and Overhang 0.5 give
						// 3 − 0.5774·0.5 ≈ 2.711.
						double x			=	LayerDistance - Overhang;
						heightAboutWall	=	EavesHeight - Util.Tan(angle) * x;
					}
				return heightAboutWall;
			}
			catch(Exception e)
			{
				Globals.ShowError(e);
				return 0.0f;
			}
		}

		/// <summary>
		/// Eave height implied by the current height at the wall.
		/// </summary>
		public		virtual	double	GetEavesHeight					()
		{
			return GetEavesHeight(GetHeightAboutWall());
		}

		/// <summary>
		/// Inverse of the fallback in GetHeightAboutWall: it adds the rise from x = 0 to the eave
		/// x, LayerDistance − Overhang. With the values above, 2.711 gives 3.0 back. Verge creases
		/// return the input.
		/// </summary>
		public		double	GetEavesHeight					(double heightAboutWall)
		{
			if(IsVerge)
			{
				return heightAboutWall;
			}
			double h	=	(LayerDistance - Overhang) * Util.Tan(Pitch);
			return heightAboutWall + h;
		}

		/// <summary>
		/// Adds only the rise across the overhang to the given height. Verge creases return it
		/// unchanged.
		/// </summary>
		public		double	GetEavesHeightRefHeight					(double refHeight)
		{
			if(IsVerge)
			{
				return refHeight;
			}
			double h = (Overhang) * Util.Tan(Pitch);
			return refHeight + h;
		}

		/// <summary>
		/// Caches the rise over SectionWidth: a width of 4 at 30° gives about 2.309.
		/// </summary>
		public								void				ComputeHeight					()
		{
			mProjectionHeight = mSectionWidth * Util.Tan(Pitch);
		}

		/// <summary>
		/// Copies b's crease state into a, target first. Sub-objects are cloned and re-parented to
		/// a, and a null part in b becomes null in a. Tag and BaseObjectReference are passed as
		/// they are. Nothing happens if either crease is null or both are the same object. The
		/// projection height, jointed crease and double-roof references are not copied.
		/// </summary>
		public static	void	CopyValues						(Crease a, Crease b)
		{
			if( a == null || b == null || a == b)
			{
				return;
			}

			a.mLayerDistance =  b.mLayerDistance;
			a.mLayerHeight = b.mLayerHeight;
			a.mEavesHeight = b.mEavesHeight;
			a.mSectionWidth = b.mSectionWidth;
			a.mEavesHeightFix = b.mEavesHeightFix;
			a.mWithGarretRoofPurlin = b.mWithGarretRoofPurlin;

            a.mWithDoubleRoof = b.mWithDoubleRoof;
            a.mDoubleRoofHeight = b.mDoubleRoofHeight;
            a.mDoubleRoofWidth = b.mDoubleRoofWidth;
            a.mDoubleRoofGroundDistance = b.mDoubleRoofGroundDistance;
            a.mDoubleRoofDistance = b.mDoubleRoofDistance;
            a.mDoubleRoofCutProjection = b.mDoubleRoofCutProjection;

			if (b.mEavesBoard != null)
			{
				a.mEavesBoard			=	b.mEavesBoard.Clone() as EavesBoard;
				a.mEavesBoard.ParentCrease = a;
			}
			else
			{
				a.mEavesBoard			=	null;
			}
			if (b.mBattens != null)
			{
				a.mBattens		=	b.mBattens.Clone() as Battens;
				a.mBattens.ParentCrease = a;
			}
			else
			{
				a.mBattens		=	null;
			}

			if (b.mHallPurlins != null)
			{
				a.mHallPurlins		=	b.mHallPurlins.Clone() as HallPurlins;
				a.mHallPurlins.ParentCrease = a;
			}
			else
			{
				a.mHallPurlins		=	null;
			}

			a.Tag			= b.Tag;
			a.mBaseObjectReference	=	b.mBaseObjectReference;

			if (b.mTiePieces != null)
			{
				a.mTiePieces		=	b.mTiePieces.Clone()			as TiePieceCollection;

				foreach(TiePiece t in a.TiePieces)
				{
					t.ParentCrease = a;
				}
			}
			else
			{
				a.mTiePieces		=	null;
			}

			if (b.mTrapezCladding != null)
			{
                a.mTrapezCladding = b.mTrapezCladding.Clone() as TrapezProfileData;
            }
			else
			{
				a.mTrapezCladding	=	null;
			}

			if (b.mCorrugatedSheetCladding != null)
			{
                a.mCorrugatedSheetCladding = b.mCorrugatedSheetCladding.Clone() as CorrugatedSheetCladdingData;
            }
			else
			{
				a.mCorrugatedSheetCladding	=	null;
			}

			if (b.mStandingSeamCladding != null)
			{
                a.mStandingSeamCladding = b.mStandingSeamCladding.Clone() as StandingSeamData;
            }
			else
			{
				a.mStandingSeamCladding	=	null;
			}
		}

        /// <summary>
        /// Copies the base state first, then the crease state. A destination that is not a Crease
        /// arrives as null, and CopyValues then does nothing.
        /// </summary>
        public override void CopyValuesTo(RoofCrease destination)
        {
            if (this == destination)
            {
                return;
            }
            base.CopyValuesTo(destination);
            CopyValues(destination as Crease, this);
        }

        /// <summary>
        /// Same as CopyValuesTo in the other direction; a source that is not a Crease leaves the
        /// crease state unchanged.
        /// </summary>
        public override void CopyValuesFrom(RoofCrease source)
        {
            if (this == source)
            {
                return;
            }
            base.CopyValuesFrom(source);
            CopyValues(this, source as Crease);
        }

        /// <summary>
        /// Copies only the six double-roof settings, through the properties, and leaves all other
        /// state of cr untouched. cr must not be null.
        /// </summary>
        public void CopyDoubleRoofValuesTo(Crease cr)
        {
            cr.WithDoubleRoof	=	this.WithDoubleRoof;
            cr.DoubleRoofHeight	=	this.DoubleRoofHeight;
            cr.DoubleRoofWidth	=	this.DoubleRoofWidth;
            cr.DoubleRoofGroundDistance	=	this.DoubleRoofGroundDistance;
            cr.DoubleRoofDistance	=	this.DoubleRoofDistance;
            cr.DoubleRoofCutProjection	=	this.DoubleRoofCutProjection;
        }


		/// <summary>
		/// Cut angle in degrees for a rafter end cut. Perpendicular to the pitch gives pitch − 90,
		/// so a 30° pitch gives −60°. Perpendicular to the axis gives −90, parallel to the axis 0,
		/// and parallel to the rafter the negated rafter angle, which arrives in radians. Any other
		/// type keeps 90.
		/// </summary>
		protected	double		GetCutAngle						(eRafterCutType type, double rafterAngle)
		{
			double cutAngle		=	90.0f;
			switch(type)
			{
				case eRafterCutType.eCutPerpPitch:
				{
					cutAngle		=	Util.RadiansToDegrees(Pitch) - 90.0f;
					break;
				}
				case eRafterCutType.eCutPerpAxis:
				{
					cutAngle		=	-90.0f;
					break;
				}
				case eRafterCutType.eCutParallelAxis:
				{
					cutAngle		=	0.0f;
					break;
				}
				case eRafterCutType.eCutParallelRafter:
				{
					cutAngle		=	-Util.RadiansToDegrees(rafterAngle); 
					break;
				}
			}
			return cutAngle;
		}

		/// <summary>
		/// Draws the rafter's side outline in section coordinates into poly and returns true. The
		/// outline starts on the top edge at the eave, follows the end cut or cuts, an optional
		/// notch over the first inferior purlin, and ends at the ridge on the bottom and top edges.
		/// With a double roof it is trimmed to start at the cut projection. The result is mirrored
		/// by dPos and bMirrow.
		/// </summary>
		public virtual bool CreateRafterView(double dPos, bool bMirrow, Poly2 poly, double deltaOverhang, Crease oppositeCrease)
		{
			// Verge creases get only a vertical eave marker at the eave x, with the first point
			// tagged with this crease, and the method returns false.
			if(IsVerge)
			{
				//Eave Line
				poly.Points.Add(new Vector2(LayerDistance - Projection, 0.5));
				poly.Points.Add(new Vector2(LayerDistance - Projection, 4));

				poly.Points[0].Tag	=	this;

				SectionPair.PairMath.MirroringHor(bMirrow, dPos, poly);
				return false;
			}

			double		ca			= Util.Cos(Pitch);
			double		rotAngle	= 90.0f;
			// Length of the eave cut leg. The rafter head distance replaces the 0.01 default when
			// it is above 0.01.
			double		rInc1	=	0.01;
			
			if(Rafter.HeadDistance > 0.01f)
			{
				rInc1	=	Rafter.HeadDistance;
			}


			rotAngle	=	GetCutAngle(Rafter.CutType1, Rafter.CutAngle1);


			long		pc			= 0;


			// l1 is the top edge through (0, LayerHeight) at the pitch. l1p is the bottom edge,
			// one rafter height lower, measured vertically as Height/cos(Pitch).
			Line2		l1			= new Line2();
			Line2		l1p			= new Line2();
			Line2		l2			= new Line2();
			Line2		l3			= new Line2();
			Line2		l6			= new Line2();
			Vector2[] p				=	new Vector2[8];

			l1.p1.x	=	0.0f;
			l1.p1.y	=	LayerHeight;
			l1.p2.x	=	l1.p1.x + 100.0f * Util.Cos(Pitch);
			l1.p2.y	=	l1.p1.y + 100.0f * Util.Sin(Pitch);

			l1p.p1.x	=	0.0f;
			l1p.p1.y	=	LayerHeight - Rafter.Height / ca;
			l1p.p2.x	=	l1p.p1.x + 100.0f * Util.Cos(Pitch);
			l1p.p2.y	=	l1p.p1.y + 100.0f * Util.Sin(Pitch);

			Vector2	tmp	=	new Vector2();

			// p[0] is the top edge at the eave x, pulled back further by deltaOverhang.
			double x		=	LayerDistance - Overhang - deltaOverhang;
			l1.IntersectLine(new Line2(x, 1.0f, x, 0.0f), tmp);
			p[0]	=	new Vector2(tmp);

			pc++;

			Vector2	rd	=	new Vector2();

            // rd, the end of the first cut leg, lies rInc1 away from p[0] at the cut angle, which
            // is converted from degrees here.
            rd.x	=	p[0].x + rInc1 * Util.Cos(Util.DegreesToRadians(rotAngle));
			rd.y	=	p[0].y + rInc1 * Util.Sin(Util.DegreesToRadians(rotAngle));

			l2		=	new Line2(new Vector2(p[0]), new Vector2(rd));

			TemplatePurlin	infP					= ParentSection.InferiorPurlin;
			int				index					= ParentSection.RoofCreases.IndexOf(this);
			// Part of the rafter below the inferior purlin's plumb distance. Only the first
			// crease, over an over-purlin inferior purlin with a positive remainder, gets a notch,
			// and for it the bottom line is moved out by that remainder.
			double				rafterBottomHeight		= Rafter.Height - infP.PlumbDis;
            bool heightWithInfP = false;

            if (infP.LocationType == ePurlinLocationType.eOverPurlin && rafterBottomHeight > 0.0001f &&	index == 0)
			{
                heightWithInfP = true;
			}

            if (heightWithInfP)
			{
				l1p		=	l1p.CreateParallel(-rafterBottomHeight);
			}

			// Signed distance of the leg end from the top edge, divided by 100. It is used only in
			// the test for a second cut.
			double		dy							=	-l1.GetDistanceTo(rd);
				dy										/= 100.0f;

			// A second cut is drawn only when one is set, the first cut is not parallel to the
			// axis, and Rafter.Height − dy exceeds 0.001. rotAngle then holds radians: 0 for a cut
			// parallel to the axis, else Pitch − CutAngle2. The leg end is added, then the second
			// leg's crossing with the bottom edge.
			if(Rafter.CutType2 != eRafterCutType.eCutNone && Rafter.CutType1 != eRafterCutType.eCutParallelAxis && Rafter.Height - dy > 0.001f)
			{
				if(Rafter.CutType2 == eRafterCutType.eCutParallelAxis)
				{
					rotAngle	=	0.0f;
				}
				else
				{
					rotAngle	=	Util.DegreesToRadians(Util.RadiansToDegrees(Pitch) - Util.RadiansToDegrees(Rafter.CutAngle2));
				}

				l3		=	new Line2();
				l3.p1.x	=	l2.p2.x;
				l3.p1.y	=	l2.p2.y;
				l3.p2.x	=	l3.p1.x + 1.0f * Util.Cos(rotAngle);
				l3.p2.y	=	l3.p1.y + 1.0f * Util.Sin(rotAngle);

				p[pc]	=	new Vector2(l2.p2);
				pc++;
				
				if(l3.IntersectLine(l1p,tmp) != Line2.IntersectLineResult.eLinesParallel)
				{
					p[pc]	=	new Vector2(tmp);
					pc++;
				}
			}
			else
			{
				// With a single cut, the first leg is extended to the bottom edge.
				if(l2.IntersectLine(l1p, tmp) != Line2.IntersectLineResult.eLinesParallel)
				{
					p[pc]	=	new Vector2(tmp);
					pc++;
				}
			}

			if(heightWithInfP)
			{
				// lga starts at the purlin's support point and runs one rafter height square to
				// the slope. The notch points are where the bottom lines meet it.
				Line2	lga = new Line2();
				lga.p1.x		=	infP.GroundDist;
				lga.p1.y		=	infP.SuppHeight;
				lga.p2.x		=	lga.p1.x	-	Rafter.Height * Util.Sin(Pitch);
				lga.p2.y		=	lga.p1.y	+	Rafter.Height * Util.Cos(Pitch);

				if(l1p.IntersectLine(lga, tmp) != Line2.IntersectLineResult.eLinesParallel)
				{
					// If the outline already lies at or past the notch, the bottom edge is moved
					// back, the last point is re-snapped to the second leg, and the notch is
					// dropped.
					if(l3.Length > 0.00001f && p[pc - 1].x > tmp.x - 0.001f)
					{
						l1p.CreateParallel(rafterBottomHeight, l1p);

						if(l3.IntersectLine(l1p, tmp) != Line2.IntersectLineResult.eLinesParallel)
						{
							p[pc - 1]	=	new Vector2(tmp);
						}
						heightWithInfP	=	false;
					}

					if(heightWithInfP)
					{
						p[pc]	=	new Vector2(tmp);
						pc++;
					}
				}

				// Second notch point: the restored bottom edge meets lga.
				if(heightWithInfP)
				{
					l1p.CreateParallel(rafterBottomHeight, l1p);
					if(l1p.IntersectLine(lga,tmp) != Line2.IntersectLineResult.eLinesParallel)
					{
						p[pc]	=	new Vector2(tmp);
						pc++;
					}
				}
			}

			// Ridge end. A flying ridge with a next crease continues along that crease's pitch
			// from the top edge above LayerDistance + SectionWidth, and with an opposite crease it
			// descends at that crease's pitch. Otherwise the ridge type is forced to a cut, and
			// the end is a vertical line pulled back by RafterRidgeCutProjection.
			if(index + 1 < ParentSection.RoofCreases.Count && this.RafterRidgeType == eRafterRidgeType.RRT_Flying)
			{
				double		height		=	LayerDistance + SectionWidth;
				l6						=	new Line2(height, 0, height, 1);
				Vector2	lp	=	new Vector2();
				l1.IntersectLine(l6, lp);

				double		a1	=	ParentSection.RoofCreases[index+1].Pitch;
				if(Math.Abs(Util.Cos(a1)) > 0.00001f)
				{
					l6		=	new Line2(lp, new Vector2(lp.x + 1.0f * Util.Cos(a1),
						lp.y + 1.0f * Util.Sin(a1)));
				}
			}
			else if(oppositeCrease != null && this.RafterRidgeType == eRafterRidgeType.RRT_Flying)
			{
				double height = LayerDistance + SectionWidth;
				l6 = new Line2(height, 0, height, 100);
				Vector2 lp = new Vector2();
				l1.IntersectLine(l6, lp);

				double a1 = oppositeCrease.Pitch;
				if(Math.Abs(Util.Cos(a1)) > 0.00001f)
				{
					l6 = new Line2(lp, new Vector2(lp.x + 100.0f * Util.Cos(a1), 
						lp.y - 100.0f * Util.Sin(a1)));
				}
			}
			else
			{
				RafterRidgeType				=	eRafterRidgeType.RRT_Cut;
				double height = LayerDistance + SectionWidth - RafterRidgeCutProjection;
				l6 = new Line2(height, 0.0f, height, 100);
			}

			// The bottom and top ridge points close the outline, and parallel lines skip a point.
			// At most seven of the eight slots get filled.
			if(l1p.IntersectLine(l6,tmp) != Line2.IntersectLineResult.eLinesParallel)
			{
				p[pc]	=	new Vector2(tmp);
				pc++;
			}
			if(l1.IntersectLine(l6,tmp) != Line2.IntersectLineResult.eLinesParallel)
			{
				p[pc]	=	new Vector2(tmp);
				pc++;
			}

			// The finished points replace whatever poly held before.
			poly.Points.Clear();
			for(long i = 0; i < pc; i ++)
			{
				poly.Points.Add(new Vector2(p[i].x, p[i].y));
			}

            // With a double roof, the outline is cut at x = LayerDistance +
            // DoubleRoofCutProjection, between the top edge (first to last point) and the bottom
            // edge (second-last to third-last point). The result is the quad cut-top, cut-bottom,
            // ridge-bottom, ridge-top. Parallel lines return false with the untrimmed outline left
            // in poly.
            if (this.mWithDoubleRoof)
            {
                Vector2 p2 = poly.Points[poly.Points.Count - 1];
                Vector2 p1 = poly.Points[poly.Points.Count - 2];
                Vector2 p7 = new Vector2();
                Vector2 p8 = new Vector2();
                Line2 l4 = new Line2(poly.Points[0],p2);
                Line2 l5 = new Line2(p1, poly.Points[poly.Points.Count - 3]);
                Line2 l7 =  new Line2(LayerDistance + this.DoubleRoofCutProjection,
                    0, LayerDistance + this.DoubleRoofCutProjection, 100);
                if (l4.IntersectLine(l7, p7) == Line2.IntersectLineResult.eLinesParallel)
                    return false;
                if (l5.IntersectLine(l7, p8) == Line2.IntersectLineResult.eLinesParallel)
                    return false;
                poly.Points.Clear();
                poly.AddPoint(p7);
				poly.AddPoint(p8);
				poly.AddPoint(p1);
				poly.AddPoint(p2);
			}

			// Callers read the tags from these fixed positions: the first point carries this
			// crease and the second the rafter's tag.
			poly.Points[0].Tag	=	this;
			poly.Points[1].Tag	=	Rafter.Tag;

			SectionPair.PairMath.MirroringHor(bMirrow, dPos, poly);
			return true;
		}

        /// <summary>
        /// Builds the second roof layer's outline from a rafter outline drawn at the double-roof
        /// height. The ridge end is replaced by a cut square to the slope at x = LayerDistance +
        /// DoubleRoofGroundDistance, and every point is lifted by the vertical size of distance
        /// plus height. Returns false without a double roof, for verge creases, and when lines are
        /// parallel.
        /// </summary>
        public virtual bool CreateDoubleRoofView( double dPos, bool bMirrow, Poly2 poly, double deltaOverhang, Crease oppositeCrease)
        {
            if (!this.mWithDoubleRoof)
                return false;

            if (IsVerge)
            {
                poly.Points.Add(new Vector2(0, 0));
                poly.Points[0].Tag = this;

                SectionPair.PairMath.MirroringHor(bMirrow, dPos, poly);
                return false;
            }

            // Clear the double-roof flag so the nested CreateRafterView call below draws a plain
            // rafter outline and does not trim it to the double-roof cut. The flag is set back to
            // true before the method returns.
            this.mWithDoubleRoof = false;

            double rH = Rafter.Height;
            // Borrow the rafter outline, drawn at the double-roof height, as the second layer's
            // profile. The real rafter height is saved in rH and put back before the method
            // returns.
            Rafter.Height = this.DoubleRoofHeight;
            // Drawn unmirrored at zero offset, so mirroring happens only once, at the end.
            this.CreateRafterView(0, false, poly, deltaOverhang, oppositeCrease);

            // The last point is the top edge at the ridge and the second-last the bottom edge at
            // the ridge. l5 runs along the top edge and l6 along the bottom edge.
            Vector2 egePobis = new Vector2(poly.Points[poly.Points.Count - 1]);
            Vector2 eGePodis = new Vector2(poly.Points[poly.Points.Count - 2]);
            Vector2 tmp2 = new Vector2();
            Vector2 tmp = new Vector2();

            Line2 l5 = new Line2(new Vector2(poly.Points[0]), egePobis);
            Line2 l6 = new Line2(eGePodis, new Vector2(poly.Points[poly.Points.Count - 3]));
            Line2 l7 = new Line2(LayerDistance + this.DoubleRoofGroundDistance, 0, LayerDistance + this.DoubleRoofGroundDistance, 100);

            // When the bottom edge does not cross the vertical line, poly keeps the plain rafter
            // outline drawn at the double-roof height.
            if (l6.IntersectLine(l7, tmp) == Line2.IntersectLineResult.eLinesParallel)
            {
                this.mWithDoubleRoof = true;
                this.Rafter.Height = rH;
                return false;
            }

            // The start of l7 becomes the point on the lower edge at the ground distance. Its end
            // is the start plus (-100·sin(Pitch), 100·cos(Pitch)), perpendicular to the roof.
            l7.p1 = tmp;
            l7.p2.x = tmp.x - 100.0f * Util.Sin(this.Pitch);
            l7.p2.y = tmp.y + 100.0f * Util.Cos(this.Pitch);

            // The perpendicular from the bottom-edge point meets the top edge in tmp2.
            if ((l5.IntersectLine(l7, tmp2) == Line2.IntersectLineResult.eLinesParallel))
            {
                this.mWithDoubleRoof = true;
                this.Rafter.Height = rH;
                return false;
            }

            // The two ridge points are replaced by the perpendicular cut, bottom point then top
            // point.
            poly.Points[poly.Points.Count - 1] = tmp2;
            poly.Points[poly.Points.Count - 2] = tmp;

            // Tags are reset. The second point gets the first page's dialog page when the rafter
            // tag is a dialog page.
            poly.Points[0].Tag = null;
            poly.Points[1].Tag = null;
            if (this.Rafter.Tag is CyDialogPage)
            {
                poly.Points[1].Tag = (this.Rafter.Tag as CyDialogPage).PageNodes[0].DialogPage;
            }
            // The lift is (distance + height)/cos(Pitch): 0.05 + 0.08 at 30° raises each point by
            // about 0.150.
            double diff = GetVertWood(this.DoubleRoofDistance + this.DoubleRoofHeight);

            foreach (Vector2 v in poly.Points)
            {
                v.y += diff;
            }

            this.mWithDoubleRoof = true;
            this.Rafter.Height = rH;
            SectionPair.PairMath.MirroringHor(bMirrow, dPos, poly);
            return true;
        }

		/// <summary>
		/// Section-plane placement of a purlin, combining a rotation about Z by 90° minus AngleX
		/// with a move to (GroundDist, SuppHeight). Over-purlin purlins take the crease pitch as
		/// AngleX, which changes the purlin itself. An AngleX under 0.00001 gives no rotation
		/// instead of 90°, and AngleX 30° gives 60°.
		/// </summary>
		public	static	Matrix34	GetPurMatrix(TemplatePurlin pur, Crease cr)
		{
			if ( pur.LocationType == ePurlinLocationType.eOverPurlin)
			{
				pur.AngleX = cr.Pitch;
			}

			double	angle2	= Util.DegreesToRadians(90.0f - Util.RadiansToDegrees(pur.AngleX));
			if(pur.AngleX < 0.00001f)
			{
				angle2 = 0;
			}

			Vector2	p		= new Vector2(pur.GroundDist, pur.SuppHeight);

			Matrix34	m	= 	new Matrix34()												*
								Matrix34.RotationZ(Util.Cos(angle2), Util.Sin(angle2))	*
								Matrix34.Translation(p.x, p.y, 0);

			return m;
		}

		/// <summary>
		/// Uses the same angle rule as GetPurMatrix, built for 3D: a shift by the purlin height
		/// along z, a rotation about x and a move to (0, GroundDist, SuppHeight).
		/// </summary>
		public	static	Matrix34	GetPurAxisMatrix(TemplatePurlin pur, Crease cr)
		{
			if ( pur.LocationType == ePurlinLocationType.eOverPurlin)
			{
				pur.AngleX = cr.Pitch;
			}

			double	angle2	= Util.DegreesToRadians(90.0f - Util.RadiansToDegrees(pur.AngleX));
			if(pur.AngleX < 0.00001f)
			{
				angle2 = 0;
			}

			Vector2	p		= new Vector2(pur.GroundDist, pur.SuppHeight);

			Matrix34	m	= 	Matrix34.Translation(0, 0, pur.Size.y)						*
								Matrix34.RotationX(angle2)									*
								Matrix34.Translation(0, p.x, p.y);

			return m;
		}

		/// <summary>
		/// Four corners of the w × h purlin section, mapped by GetPurMatrix and starting at the
		/// local origin. The first point carries the purlin and the second its tag.
		/// </summary>
		public			Poly2	GetPurlinPoly(TemplatePurlin pur, Crease cr, bool isRidgePurlin)
		{
			Poly2				poly	=	new Poly2();

			double					h		=	pur.Size.y;
			double					w		=	pur.Size.x;

			Matrix34			m		=	GetPurMatrix(pur, cr);

			Vector2				p1		=	new Vector2(m.MultPoint(0.0f, 0.0f, 0.0f));

			Vector2				p2		=	new Vector2(m.MultPoint(0.0f, h, 0.0f));
			Vector2				p3		=	new Vector2(m.MultPoint(w, h, 0.0f));
			Vector2				p4		=	new Vector2(m.MultPoint(w, 0.0f, 0.0f));

			poly.Points.Add(new Vector2(p1));
			poly.Points.Add(new Vector2(p2));
			poly.Points.Add(new Vector2(p3));
			poly.Points.Add(new Vector2(p4));

			poly.Points[0].Tag	=	pur;
			poly.Points[1].Tag	=	pur.Tag;

			return poly;
		}

		/// <summary>
		/// Adds the inferior purlin for the first crease and every purlin of this crease. It then
		/// mirrors every polygon in the list, including any that were there before the call. Verge
		/// creases add nothing and return false.
		/// </summary>
		public 	bool			CreatePurlinPolys(double dPos, bool bMirrow, Poly2List	polyPurlins)
		{
			if(IsVerge)
			{
				return false;
			}

			if(ParentSection.RoofCreases.IndexOf(this) == 0)
			{
				polyPurlins.Add(GetPurlinPoly(ParentSection.InferiorPurlin, this, false));
			}

			foreach(TemplatePurlin t in Purlins)
			{
				polyPurlins.Add(GetPurlinPoly(t, this, false));
			}

			foreach(Poly2 p in polyPurlins)
			{
				SectionPair.PairMath.MirroringHor(bMirrow, dPos, p);
			}
			return true;
		}

		/// <summary>
		/// Derives P.SuppHeight from the crease geometry and stores it on P; a near-vertical crease
		/// returns 0 and leaves it unchanged. With EavesHeightFix the height starts from
		/// EavesHeight across Overhang + GroundDist; otherwise it starts from the wall height
		/// (over-pitch) or LayerHeight (over-purlin). Over-pitch also subtracts the purlin height.
		/// Fixed over-pitch example: 3 + 2·1 − 0.1414 − 0.2 = 4.6586.
		/// </summary>
		public		double	GetSuppHeight					(TemplatePurlin P)
		{
			if(Math.Abs(Util.Cos(Pitch)) < 0.00001f)
			{
				return 0.0f;
			}

			double	suppHeight	=	P.SuppHeight;

			if(!EavesHeightFix)
			{
				if(P.LocationType == ePurlinLocationType.eOverPitch)
				{
					suppHeight	=	P.GroundDist * Util.Tan(Pitch) + GetHeightAboutWall() - GetVertWood(P.PlumbDis) - P.Size.y;
				}
				else
				{
					suppHeight	=	P.GroundDist * Util.Tan(Pitch) + LayerHeight - GetVertWood(P.PlumbDis);
				}
			}
			else
			{
				if(P.LocationType == ePurlinLocationType.eOverPitch)
				{
					suppHeight	=	EavesHeight + (Overhang + P.GroundDist) * Util.Tan(Pitch) - GetVertWood(P.PlumbDis) - P.Size.y;
				}
				else
				{
					suppHeight	=	EavesHeight + (Overhang + P.GroundDist) * Util.Tan(Pitch) - GetVertWood(P.PlumbDis);
				}
			}
			
			P.SuppHeight	=	suppHeight;

			return suppHeight;
		}

		/// <summary>
		/// Vertical extent of a depth measured square to the slope, aufholz/cos(Pitch): 0.1 at 60°
		/// gives 0.2. A near-vertical crease returns the input.
		/// </summary>
		public		double	GetVertWood						(double aufholz)
		{
			double	cos	=	Util.Cos(Pitch);
			if(Math.Abs(cos) < 0.00001f)
			{
				return aufholz;
			}
			else
			{
				return aufholz/cos;
			}
		}

		/// <summary>
		/// Horizontal counterpart: cos(90° − Pitch) is sin(Pitch), so 0.1 at 30° gives 0.2. A flat
		/// crease returns the input.
		/// </summary>
		public		double	GetHorizontalAufholz			(double aufholz)
		{
			double	cos	=	Util.Cos(Util.DegreesToRadians(90.0f - Util.RadiansToDegrees(Pitch)));
			if(Math.Abs(cos) < 0.00001f)
			{
				return aufholz;
			}
			else
			{
				return aufholz/cos;
			}
		}

		/// <summary>
		/// Crease line starting at the chosen reference: the cut point with the previous crease,
		/// the wall point at x = 0, or the eave point. Any other value starts at (0, 0).
		/// </summary>
		public		Line2	GetCreaseLine				(eDirectionLineRefPoint refPoint, bool plumbDisParallel)
		{
			Vector2	l1p	=	new Vector2(0.0f, 0.0f);
			switch(refPoint)
			{
				case eDirectionLineRefPoint.ePrevCreaseIntersectPoint:
				{
					l1p	=	new Vector2(LayerDistance, GetCutPointHeight);
					break;
				}
				case eDirectionLineRefPoint.eWallPoint:
				{
					l1p	=	new Vector2(0.0f, LayerHeight);
					break;
				}
				case eDirectionLineRefPoint.eEavePoint:
				{
					l1p	=	new Vector2(LayerDistance - Projection, EavesHeight);
					break;
				}
			}

			return GetCreaseLine(l1p, plumbDisParallel);
		}

		/// <summary>
		/// Unit-length line from a clone of RefPoint along the pitch. With plumbDisParallel it is
		/// offset by the inferior purlin's plumb distance, or by 0 when there is none.
		/// </summary>
		public		Line2		GetCreaseLine				(Vector2 RefPoint, bool plumbDisParallel)
		{
			double				plumbDis	=	0.0f;

			Line2				l1p			=	new Line2();

			if(InfPurlin != null)
			{
				plumbDis	=	InfPurlin.PlumbDis;
			}

			l1p.p1		=	RefPoint.Clone() as Vector2;
			l1p.p2.x	=	l1p.p1.x	+	1.0f * Util.Cos(Pitch);
			l1p.p2.y	=	l1p.p1.y	+	1.0f * Util.Sin(Pitch);

			if(plumbDisParallel)
			{
				l1p			=	l1p.CreateParallel(plumbDis);
			}

			return l1p;
		}

		/// <summary>
		/// Rafter line from the eave point, SectionWidth long along the pitch, so its horizontal
		/// reach is SectionWidth·cos(Pitch).
		/// </summary>
		public		Line2		GetRafterLine				()
		{
			Line2	l1p	=	new Line2();
			l1p.p1.x		=	LayerDistance - Projection;
			l1p.p1.y		=	EavesHeight;

			l1p.p2.x		=	l1p.p1.x	+	SectionWidth * Util.Cos(Pitch);
			l1p.p2.y		=	l1p.p1.y	+	SectionWidth * Util.Sin(Pitch);
			return l1p;
		}

		/// <summary>
		/// Inverse of GetSuppHeight without EavesHeightFix: it sets each purlin's GroundDist from
		/// its support height. Over-pitch example: support 3, height 0.2, plumb 0.1 at 45° (0.1414)
		/// and wall height 2 give (3.3414 − 2)/1 = 1.3414. A flat pitch leaves all purlins
		/// unchanged, and errors show a message.
		/// </summary>
		public						void				ComputeCentrePurlins				()
		{
			if(Purlins == null)
				return;

			try
			{
				double				heightAboutWall	=	GetHeightAboutWall();				
				if(Math.Abs(Util.Tan(Pitch)) < 0.00001f)
					return;
				foreach(TemplatePurlin p in Purlins)
				{
					switch(p.LocationType)
					{
						case ePurlinLocationType.eOverPitch:
						default:
						{
							double	b	=	(p.SuppHeight + p.Size.y+ GetVertWood(p.PlumbDis) - heightAboutWall)/Util.Tan(Pitch);
							p.GroundDist	=	b;
							break;
						}
						case ePurlinLocationType.eOverPurlin:
						{
							double	rafterHeight					=	Util.Tan(Pitch);
							if(Math.Abs(rafterHeight) < 0.00001f)
							{
								return;
							}
							double	b							=	(p.SuppHeight + GetVertWood(p.PlumbDis) - heightAboutWall)/rafterHeight;
							p.GroundDist	=	b;
							break;
						}
					}
				}
			}
			catch(Exception e)
			{
				Globals.ShowError(e);
			}
		}

		/// <summary>
		/// Calls Compute on each tie piece; does nothing when the collection is null.
		/// </summary>
		public						void				ComputeTiePieces						()
		{
			if(TiePieces == null)
			{
				return;
			}

			foreach(object o in TiePieces)
			{
				TiePiece t	=	o as TiePiece;
				t.Compute();
			}
		}



		/// <summary>
		/// Height at the top end of this crease: the section's ridge height for the last crease,
		/// otherwise the next crease's cut point height. Errors give 0.
		/// </summary>
		public	double				GetTopCutPoint					()
		{
			try
			{
				int	index	=	ParentSection.RoofCreases.IndexOf(this);
				if(index == ParentSection.RoofCreases.Count - 1)
				{
					return (ParentSection as Section).GetRidgeHeight();
				}
				return (ParentSection.RoofCreases[index + 1] as Crease).GetCutPointHeight;
			}
			catch(Exception e)
			{
				Globals.ShowError(e);
				return 0.0f;
			}
		}

		/// <summary>
		/// Crease at the same index in the opposite section, or null when there is no opposite
		/// section or the index lies past its end.
		/// </summary>
		public	Crease				GetOppoCrease					()
		{
			try
			{
				Section	section	=	(ParentSection as Section).OppoSection;
				if(section == null)
				{
					return null;
				}
				int		index	=	ParentSection.RoofCreases.IndexOf(this);
				if(index + 1 > section.RoofCreases.Count)
				{
					return null;
				}
				return section.RoofCreases[index] as Crease;
			}
			catch(Exception e)
			{
				Globals.ShowError(e);
				return null;
			}
		}

		/// <summary>
		/// Shifts purlin plumb distances by the change in rafter height, so Rafter.Height must
		/// already hold the new value. The inferior purlin follows for the first crease, the ridge
		/// purlin for the last (both for a single crease), and every purlin of this crease. Going
		/// from 0.20 to 0.24 adds 0.04 to each.
		/// </summary>
		public						void				OptimizePurlinPlumbDis			(double oldRafterHeight)
		{
			double deltaRafterHeight = this.Rafter.Height - oldRafterHeight;
			if(ParentSection.RoofCreases.IndexOf(this) == 0)
			{
				ParentSection.InferiorPurlin.PlumbDis += deltaRafterHeight;
			}
			if((ParentSection.RoofCreases.IndexOf(this)) == ParentSection.RoofCreases.Count - 1)
			{
				ParentSection.RidgePurlin.PlumbDis += deltaRafterHeight;
			}
			if(Purlins != null)
			{
				foreach(object o in Purlins)
				{
					TemplatePurlin p	=	o as TemplatePurlin;
					p.PlumbDis	+= deltaRafterHeight;
				}
			}
		}

		/// <summary>
		/// Sets the eave height from this crease's line through refPoint. That line meets the
		/// previous crease's line at their kink, and the eave height is read where the line crosses
		/// x = kink − Projection. The first crease and parallel lines leave it unchanged.
		/// </summary>
		public			void				ComputeEaveByRefPoint			(Vector2 refPoint)
		{
			int	index	=	
				CreaseIndex;

			if(index == 0)
			{
				return;
			}

			Crease			preCrease = null;
			Line2	l1	=	null;
			Line2	l2	=	null;
			Line2	l3	=	null;

			Vector2	p1	=	new Vector2();
			Vector2	p2	=	new Vector2();

			preCrease	=	ParentSection.RoofCreases[index - 1] as Crease;
			if(preCrease == null)
			{
				return;
			}
			l1			=	preCrease.GetCreaseLine(eDirectionLineRefPoint.ePrevCreaseIntersectPoint, false);

			l2			=	GetCreaseLine(refPoint, false);

			if(l2.IntersectLine(l1, p1) == Line2.IntersectLineResult.eLinesParallel)
			{
				return;
			}

			l3			=	new Line2(p1.x - Projection, 100, p1.x - Projection, -100);

			if(l2.IntersectLine(l3, p2) == Line2.IntersectLineResult.eLinesParallel)
			{
				return;
			}
			EavesHeight	=	p2.y;
		}

		/// <summary>
		/// Re-derives Projection as the horizontal distance from the eave point to where this
		/// crease meets the previous crease, or the wall line x = 0 for the first crease, which
		/// needs an inferior purlin. Unless the section width is automatic, SectionWidth changes by
		/// old minus new projection, so going from 0.5 to 0.6 shortens it by 0.1. The battens
		/// follow the new value.
		/// </summary>
		public			void				ComputeProjectionByEave			()
		{
			Line2	l1		=	new Line2();
			Vector2	p1		=	new Vector2();

			if(CreaseIndex == 0)
			{
				if(InfPurlin == null)
				{
					return;
				}

				l1.p1.x	=	0.0f;
				l1.p1.y	=	-100.0f;

				l1.p2.x	=	0.0f;
				l1.p2.y	=	100.0f;
			}
			else
			{
				l1	=	(ParentSection.RoofCreases[ParentSection.RoofCreases.IndexOf(this)-1] as Crease).GetCreaseLine(eDirectionLineRefPoint.eWallPoint, false);
			}
			Line2	l2		=	GetCreaseLine(eDirectionLineRefPoint.eEavePoint, false);

			Vector2	p2		=	new Vector2();
			Line2	l3		=	new Line2(0.0f, EavesHeight, 1.0f, EavesHeight);

			if(l2.IntersectLine(l1,p1) == Line2.IntersectLineResult.eLinesParallel)
			{
				return;
			}

			if(l2.IntersectLine(l3,p2) == Line2.IntersectLineResult.eLinesParallel)
			{
				return;
			}

			double	oldProj		=	Projection;
			double	newProj		=	p1.x - p2.x;

			if(!(ParentSection as Section).AutoSectionWidth)
			{
				double delta		=	oldProj - newProj;
				SectionWidth		+=	delta;
			}

			Projection		=	newProj;
			Battens.ProjectionAbout		=	newProj;
		}

		/// <summary>
		/// Runs ComputeProjectionByEave, then shifts the inferior purlin so that its top and ground
		/// distance land on a crossing. That crossing is where the plumb-offset crease line through
		/// the start point meets the purlin's vertical (first crease) or the previous crease's
		/// offset line. Parallel lines leave the purlin as it is.
		/// </summary>
		public	void				ComputeInfPur					(Vector2 creaseLineStartPoint)
		{
			if(InfPurlin == null)
			{
				return;
			}

			Line2	l1		=	new Line2();
			Vector2	p1		=	new Vector2();
			Line2	l2		=	GetCreaseLine(creaseLineStartPoint, true);

			double	deltaGD	=	0.0f;
			double	deltaSH	=	0.0f;

			ComputeProjectionByEave();

			if(CreaseIndex == 0)
			{
				l1.p1.x	=	InfPurlin.GroundDist;
				l1.p1.y	=	-100.0f;

				l1.p2.x	=	InfPurlin.GroundDist;
				l1.p2.y	=	100.0f;
			}
			else
			{
				Crease			crease	=	ParentSection.RoofCreases[CreaseIndex - 1] as Crease;
				l1	=	crease.GetCreaseLine(eDirectionLineRefPoint.ePrevCreaseIntersectPoint, true);
			}

			if(l2.IntersectLine(l1, p1) == Line2.IntersectLineResult.eLinesParallel)
			{
				return;
			}

			deltaGD		=	p1.x - InfPurlin.GroundDist;
			deltaSH		=	p1.y - (InfPurlin.SuppHeight + InfPurlin.Size.y);

			InfPurlin.SuppHeight	+=	deltaSH;
			InfPurlin.GroundDist	+=	deltaGD;
		}

		/// <summary>
		/// Lowers both the inferior purlin's support and the eave height by the same delta; does
		/// nothing without an inferior purlin.
		/// </summary>
		public	void				MoveInfPurlinSuppHeight			(double delta)
		{
			if(InfPurlin == null)
			{
				return;
			}

			InfPurlin.SuppHeight	-=	delta;
			EavesHeight		= EavesHeight - delta;
		}

		/// <summary>
		/// Keeps the eave on the slope: lowering it by eaveDelta lengthens Overhang by
		/// eaveDelta/tan(Pitch). A drop of 0.1 at 45° adds 0.1 to the overhang.
		/// </summary>
		public	void				CalcOverhangOnEaveMove			(double eaveDelta)
		{
			double dOverhang = eaveDelta / Util.Tan(Pitch);
			Overhang = Overhang + dOverhang;
			EavesHeight = EavesHeight - eaveDelta;
		}

		/// <summary>
		/// Solves a new pitch for a new eave height about the chosen pivot, then re-derives eave,
		/// projection or inferior purlin through ComputeAfterCreaseRotation. The pivot point is
		/// taken before Pitch changes, since its height depends on the pitch. The inferior-purlin
		/// pivot only sets Pitch. Errors show a message.
		/// </summary>
		public	void				AdjustEave_Height				(eEavesHeightAdjustPoint rotationPoint, double newHeight)
		{
			try
			{
				switch(rotationPoint)
				{
					case eEavesHeightAdjustPoint.eAdjustAtRidge:
					{
						Vector2		refPoint	=	new Vector2(LayerDistance + SectionWidth, GetCutPointHeight + SectionHeight);

						Pitch=	GetPitch(
							eRotationPoint.eEave,
							eRotationPoint.eRidge,
							newHeight);

						ComputeAfterCreaseRotation(eRotationPoint.eRidge, refPoint);
						
						break;
					}
					case eEavesHeightAdjustPoint.eAdjustAtHeightAboutWall:
					{
						Vector2		refPoint	=	new Vector2(LayerDistance, GetCutPointHeight);

						Pitch=	GetPitch(
							eRotationPoint.eEave,
							eRotationPoint.eRoofOutSide,
							newHeight);

						ComputeAfterCreaseRotation(eRotationPoint.eRoofOutSide, refPoint);
						break;
					}
					case eEavesHeightAdjustPoint.eAdjustAtInferiorPurlin:
					{
						if( InfPurlin != null)
						{
							Pitch	=	GetPitch(
								eRotationPoint.eInferiorPurlin,
								eRotationPoint.eEave,
								InfPurlin,
								newHeight);
						}
						break;
					}
				}
			}
			catch(Exception e)
			{
				Globals.ShowError(e);
			}
		}

		/// <summary>
		/// Same pattern for a new ridge height. The eave pivot uses the point at LayerDistance −
		/// Overhang at the current EavesHeight.
		/// </summary>
		public	void				AdjustRidge_Height				(eRidgeHeightAdjustPoint rotationPoint, double newHeight)
		{
			try
			{
				switch(rotationPoint)
				{
					case eRidgeHeightAdjustPoint.eAdjustAtEave:
					{
						Pitch	=	GetPitch(
							eRotationPoint.eRidge,
							eRotationPoint.eEave,
							newHeight);

						ComputeAfterCreaseRotation(eRotationPoint.eEave, new Vector2(LayerDistance - Overhang, EavesHeight));
						break;
					}
					case eRidgeHeightAdjustPoint.eAdjustAtHeightAboutWall:
					{
						Vector2		refPoint	=	new Vector2(LayerDistance, GetCutPointHeight);

						Pitch	=	GetPitch(
							eRotationPoint.eRidge,
							eRotationPoint.eRoofOutSide,
							newHeight);

						ComputeAfterCreaseRotation(eRotationPoint.eRoofOutSide, refPoint);

						break;
					}
					case eRidgeHeightAdjustPoint.eAdjustAtInferiorPurlin:
					{
						if(InfPurlin != null)
						{
							Pitch	=	GetPitch(
								eRotationPoint.eInferiorPurlin,
								eRotationPoint.eRidge,
								InfPurlin,
								newHeight);
						}
						break;
					}
				}
			}
			catch(Exception e)
			{
				Globals.ShowError(e);
			}
		}

		/// <summary>
		/// The new support height is stored on the ridge purlin before solving, because a purlin's
		/// rotation point is read from its SuppHeight and not from the value passed in. Returns
		/// quietly when there is no ridge purlin.
		/// </summary>
		public	void				AdjustRidgePurlin_SuppHeight	(eRidgeHeightAdjustPoint rotationPoint, double newSuppHeight)
		{
			try
			{
				TemplatePurlin ridgePurlin	=	ParentSection.RidgePurlin;
				if(ridgePurlin == null)
				{
					return;
				}
				ridgePurlin.SuppHeight		=	newSuppHeight;

				switch(rotationPoint)
				{
					case eRidgeHeightAdjustPoint.eAdjustAtEave:
					{
						Pitch	=	GetPitch(
							eRotationPoint.eEave,
							eRotationPoint.eRidgePurlin,
							ridgePurlin,
							newSuppHeight);
						ComputeAfterCreaseRotation(eRotationPoint.eEave, new Vector2(LayerDistance - Overhang, EavesHeight));

						break;
					}
					case eRidgeHeightAdjustPoint.eAdjustAtHeightAboutWall:
					{
						Vector2			refPoint	=	new Vector2(LayerDistance, GetCutPointHeight);

						Pitch	=	GetPitch(
							eRotationPoint.eRoofOutSide,
							eRotationPoint.eRidgePurlin,
							ridgePurlin,
							newSuppHeight);
						ComputeAfterCreaseRotation(eRotationPoint.eRoofOutSide, refPoint);

						break;
					}
					case eRidgeHeightAdjustPoint.eAdjustAtInferiorPurlin:
					{
						if(InfPurlin != null)
						{
							Pitch	=	GetPitch(
								ridgePurlin,
								InfPurlin,
								newSuppHeight);
						}
						break;
					}
				}
			}
			catch(Exception e)
			{
				Globals.ShowError(e);
			}
		}

		/// <summary>
		/// Same pattern for a purlin of this crease picked by index; an invalid index does nothing.
		/// eGroundDistanceVariable only stores the height and leaves the pitch as it is.
		/// </summary>
		public	void				AdjustCentrePurlin_SuppHeight	(
			eCentrePurSuppHeightAdjustPoint rotationPoint, int centrePurlinIndex, double newSuppHeight)
		{
			try
			{
				TemplatePurlin cp	=	CentrePurlin(centrePurlinIndex);
				if(cp == null)
				{
					return;
				}
				cp.SuppHeight	=	newSuppHeight;

				switch(rotationPoint)
				{
					case eCentrePurSuppHeightAdjustPoint.eAdjustAtEave:
					{
						Pitch	=	GetPitch(
							eRotationPoint.eEave,
							eRotationPoint.eCentrePurlin,
							cp,
							newSuppHeight);
						ComputeAfterCreaseRotation(eRotationPoint.eEave, new Vector2(LayerDistance - Overhang, EavesHeight));

						break;
					}
					case eCentrePurSuppHeightAdjustPoint.eAdjustAtHeightAboutWall:
					{
						Vector2			refPoint	=	new Vector2(LayerDistance, GetCutPointHeight);

						Pitch	=	GetPitch(
							eRotationPoint.eRoofOutSide,
							eRotationPoint.eCentrePurlin,
							cp,
							newSuppHeight);
						ComputeAfterCreaseRotation(eRotationPoint.eRoofOutSide, refPoint);

						break;
					}
					case eCentrePurSuppHeightAdjustPoint.eAdjustAtRidge:
					{
						Vector2			refPoint	=	new Vector2(LayerDistance + SectionWidth, GetCutPointHeight + SectionHeight);

						Pitch	=	GetPitch(
							eRotationPoint.eRidge,
							eRotationPoint.eCentrePurlin,
							cp,
							newSuppHeight);
						ComputeAfterCreaseRotation(eRotationPoint.eRidge, refPoint);
						
						break;
					}
					case eCentrePurSuppHeightAdjustPoint.eAdjustAtRidgePurlin:
					{
						if(ParentSection.RidgePurlin != null)
						{
							Pitch	=	GetPitch(
								cp,
								ParentSection.RidgePurlin,
								newSuppHeight);

							ComputeAfterCreaseRotation(eRotationPoint.eRidgePurlin, new Vector2(ParentSection.RidgePurlin.GroundDist, 
								ParentSection.RidgePurlin.SuppHeight + ParentSection.RidgePurlin.Size.y));
						}
						break;
					}
					case eCentrePurSuppHeightAdjustPoint.eAdjustAtInferiorPurlin:
					{
						if(InfPurlin != null)
						{
							Pitch	=	GetPitch(
								cp,
								InfPurlin,
								newSuppHeight);
						}
						break;
					}
					case eCentrePurSuppHeightAdjustPoint.eGroundDistanceVariable:
					{
						cp.SuppHeight		=	newSuppHeight;
						break;
					}
				}
			}
			catch(Exception e)
			{
				Globals.ShowError(e);
			}
		}

		/// <summary>
		/// Counterpart for the ground distance. eSuppHeightVariable keeps the pitch and recomputes
		/// the support height through GetSuppHeight.
		/// </summary>
		public	void				AdjustCentrePurlin_GroundDis	(
			eCentrePurGroundDisAdjustPoint rotationPoint, int centrePurlinIndex, double newGroundDis)
		{
			try
			{
				TemplatePurlin cp	=	CentrePurlin(centrePurlinIndex);
				if(cp == null)
				{
					return;
				}
				cp.GroundDist			=	newGroundDis;

				switch(rotationPoint)
				{
					case eCentrePurGroundDisAdjustPoint.eAdjustAtEave:
					{
						Pitch	=	GetPitch(
							eRotationPoint.eEave,
							eRotationPoint.eCentrePurlin,
							cp,
							newGroundDis);
						ComputeAfterCreaseRotation(eRotationPoint.eEave, new Vector2(LayerDistance - Overhang, EavesHeight));

						break;
					}
					case eCentrePurGroundDisAdjustPoint.eAdjustAtHeightAboutWall:
					{
						Vector2			refPoint	=	new Vector2(LayerDistance, GetCutPointHeight);

						Pitch	=	GetPitch(
							eRotationPoint.eRoofOutSide,
							eRotationPoint.eCentrePurlin,
							cp,
							newGroundDis);
						ComputeAfterCreaseRotation(eRotationPoint.eRoofOutSide, refPoint);

						break;
					}
					case eCentrePurGroundDisAdjustPoint.eAdjustAtRidge:
					{
						Vector2			refPoint	=	new Vector2(LayerDistance + SectionWidth, GetCutPointHeight + SectionHeight);

						Pitch	=	GetPitch(
							eRotationPoint.eRidge,
							eRotationPoint.eCentrePurlin,
							cp,
							newGroundDis);
						ComputeAfterCreaseRotation(eRotationPoint.eRidge, refPoint);
						
						break;
					}
					case eCentrePurGroundDisAdjustPoint.eAdjustAtRidgePurlin:
					{
						if(ParentSection.RidgePurlin != null)
						{
							Pitch	=	GetPitch(
								cp,
								ParentSection.RidgePurlin,
								newGroundDis);

							ComputeAfterCreaseRotation(eRotationPoint.eRidgePurlin, new Vector2(ParentSection.RidgePurlin.GroundDist, 
								ParentSection.RidgePurlin.SuppHeight + ParentSection.RidgePurlin.Size.y));
						}
						break;
					}
					case eCentrePurGroundDisAdjustPoint.eAdjustAtInferiorPurlin:
					{
						if(InfPurlin != null)
						{
							Pitch	=	GetPitch(
								cp,
								InfPurlin,
								newGroundDis);
						}
						break;
					}
					case eCentrePurGroundDisAdjustPoint.eSuppHeightVariable:
					{
						cp.GroundDist		=	newGroundDis;
						GetSuppHeight(cp);
						break;
					}
				}
			}
			catch(Exception e)
			{
				Globals.ShowError(e);
			}
		}

		/// <summary>
		/// Purlin at the given index, or null when the index lies outside 0 to Count − 1. Errors,
		/// such as a missing purlin list, show a message and give null.
		/// </summary>
		public					TemplatePurlin			CentrePurlin					(int index)
		{
			try
			{
				int		cpc	=	Purlins.Count - 1;
				if(index >= 0 && index <= cpc)
				{
					return Purlins[index] as TemplatePurlin;
				}
				return null;
			}
			catch(Exception e)
			{
				Globals.ShowError(e);
				return null;
			}
		}

		/// <summary>
		/// The vector (0, cos(π − Pitch), sin(π − Pitch)) mapped by GetMatrix as a direction,
		/// without normalizing.
		/// </summary>
		public		Vector3			GetRafterDoubleRoofCut		()
		{
			Matrix34		m	=	GetMatrix();

			double angle	=	Math.PI - this.Pitch;

			Vector3 v		=	m.MultNormalNotNormalize(new Vector3(0.0f, Util.Cos(angle), Util.Sin(angle)));

			return v;
		}

        #region GetPitch


        /// <summary>
        /// Solves the pitch so that the purlin's plumb distance, measured square to the slope,
        /// equals its PlumbDis. The purlin point is raised by a vertical offset, the pitch is taken
        /// from it, and the offset is corrected by the remaining difference up to 999 times. At
        /// about 30° with PlumbDis 0.1: 0.01 gives 0.00866, 0.1013 gives 0.0877, and the offset
        /// converges to 0.1155. Parameters arrive reference first, while ComputePitch takes the
        /// adjusted point first.
        /// </summary>
        private double GetPitch(eRotationPoint referencePoint, eRotationPoint adjustedPoint, TemplatePurlin purlin, double newValue)
        {
            if (purlin == null)
            {
                return Pitch;
            }
            double pitch = 0;
            double plumbDis = purlin.PlumbDis;
            double verticalPlumbDis = 0.01;
            double currentPlumbDis = 0;
            double delta = 0;
            pitch = ComputePitch(adjustedPoint, referencePoint, purlin, 0.01, newValue);
            // A zero plumb distance starts with no offset, which matches at once.
            if (Torvolio.CyMath.Util.Abs(plumbDis) < 1E-05)
            {
                verticalPlumbDis = 0;
                pitch = ComputePitch(adjustedPoint, referencePoint, purlin, verticalPlumbDis, newValue);
            }
            currentPlumbDis = CalcPlumbDistance(pitch, verticalPlumbDis);
            if (Torvolio.CyMath.Util.Abs(currentPlumbDis - plumbDis) < 1E-05)
            {
                // If the first estimate already matches, it is taken, unless it collapses to zero
                // or below, in which case the current Pitch is kept.
                return (pitch < 1E-05) ? Pitch : pitch;
            }
            for (int i = 1; i < 1000; i++)
            {
                delta = plumbDis - currentPlumbDis;
                if (Torvolio.CyMath.Util.Abs(delta) < 1E-05)
                {
                    break;
                }
                verticalPlumbDis += delta;
                pitch = ComputePitch(adjustedPoint, referencePoint, purlin, verticalPlumbDis, newValue);
                currentPlumbDis = CalcPlumbDistance(pitch, verticalPlumbDis);
            }
            // A result under 0.00001 keeps the current Pitch.
            if (pitch < 1E-05)
            {
                return Pitch;
            }
            return pitch;
        }

        /// <summary>
        /// Two-purlin variant: each purlin point carries its own vertical offset, and both are
        /// corrected together until both plumb distances match. If the first estimate already
        /// matches both, the current Pitch is returned unchanged.
        /// </summary>
        private double GetPitch(TemplatePurlin adjustedPurlin, TemplatePurlin referencePurlin, double newValue)
        {
            if ((adjustedPurlin == null) || (referencePurlin == null))
            {
                return Pitch;
            }
            double pitch = 0;
            double adjustedPlumbDis = adjustedPurlin.PlumbDis;
            double referencePlumbDis = referencePurlin.PlumbDis;
            double adjustedVerticalPlumbDis = 0.01;
            double referenceVerticalPlumbDis = 0.01;
            double adjustedCurrentPlumbDis = 0;
            double referenceCurrentPlumbDis = 0;
            double adjustedDelta = 0;
            double referenceDelta = 0;
            pitch = ComputePitch(adjustedPurlin, referencePurlin, adjustedVerticalPlumbDis, referenceVerticalPlumbDis, newValue);
            adjustedCurrentPlumbDis = CalcPlumbDistance(pitch, adjustedVerticalPlumbDis);
            referenceCurrentPlumbDis = CalcPlumbDistance(pitch, referenceVerticalPlumbDis);
            if ((Torvolio.CyMath.Util.Abs(adjustedCurrentPlumbDis - adjustedPlumbDis) < 1E-05) && (Torvolio.CyMath.Util.Abs(referenceCurrentPlumbDis - referencePlumbDis) < 1E-05))
            {
                return Pitch;
            }
            for (int i = 1; i < 1000; i++)
            {
                adjustedDelta = adjustedPlumbDis - adjustedCurrentPlumbDis;
                referenceDelta = referencePlumbDis - referenceCurrentPlumbDis;
                if ((Torvolio.CyMath.Util.Abs(adjustedDelta) < 1E-05) && (Torvolio.CyMath.Util.Abs(referenceDelta) < 1E-05))
                {
                    break;
                }
                adjustedVerticalPlumbDis += adjustedDelta;
                referenceVerticalPlumbDis += referenceDelta;
                pitch = ComputePitch(adjustedPurlin, referencePurlin, adjustedVerticalPlumbDis, referenceVerticalPlumbDis, newValue);
                adjustedCurrentPlumbDis = CalcPlumbDistance(pitch, adjustedVerticalPlumbDis);
                referenceCurrentPlumbDis = CalcPlumbDistance(pitch, referenceVerticalPlumbDis);
            }
            if (pitch < 1E-05)
            {
                return Pitch;
            }
            return pitch;
        }

        /// <summary>
        /// Pitch between two points on the crease. Any point not on the crease, or a result under
        /// 0.00001, keeps the current Pitch.
        /// </summary>
        private double GetPitch(eRotationPoint adjustedPoint, eRotationPoint referencePoint, double newHeight)
        {
            if ((!IsPointOnCrease(adjustedPoint) || !IsPointOnCrease(referencePoint)))
            {
                return Pitch;
            }
            double pitch = ComputePitch(adjustedPoint, referencePoint, null, 0, newHeight);
            if (pitch < 1E-05)
            {
                return Pitch;
            }
            return pitch;
        }

        #endregion

        /// <summary>
        /// Rotation point for the adjusted side, using a supplied height. Purlin points ignore that
        /// height: over-pitch uses the purlin top and over-purlin its support, both raised by
        /// offset, and other types give (0, 0). Eave and ridge take their x from the crease.
        /// eRoofOutSide is not matched here and gives (0, 0); the callers shown pass it only as a
        /// reference point.
        /// </summary>
        private Vector2 GetRotationPoint(eRotationPoint point, double height, TemplatePurlin purlin, double offset)
        {
            Vector2 v2 = new Vector2(0, 0);
            if (!IsPointOnCrease(point))
            {
                if (purlin == null)
                {
                    return v2;
                }
                if (purlin.LocationType == ePurlinLocationType.eOverPitch)
                {
                    v2 = new Vector2(purlin.GroundDist, (purlin.SuppHeight + purlin.Size.y) + offset);
                    return v2;
                }
                if (purlin.LocationType == ePurlinLocationType.eOverPurlin)
                {
                    v2 = new Vector2(purlin.GroundDist, purlin.SuppHeight + offset);
                }
                return v2;
            }
            switch (point)
            {
                case eRotationPoint.eEave:
                    v2 = new Vector2(LayerDistance - Projection, height);
                    return v2;

                case eRotationPoint.eRidge:
                    v2 = new Vector2(LayerDistance + SectionWidth, height);
                    return v2;
            }
            return v2;
        }

        /// <summary>
        /// Reference-side version. Eave, roof-outside and ridge use their current heights:
        /// EavesHeight, the cut point height, and the cut point height plus SectionHeight. Purlin
        /// points work as in the other overload.
        /// </summary>
        private Vector2 GetRotationPoint(eRotationPoint point, TemplatePurlin purlin, double offset)
        {
            Vector2 v2 = new Vector2(0, 0);
            if (!IsPointOnCrease(point))
            {
                if (purlin == null)
                {
                    return v2;
                }
                if (purlin.LocationType == ePurlinLocationType.eOverPitch)
                {
                    v2 = new Vector2(purlin.GroundDist, (purlin.SuppHeight + purlin.Size.y) + offset);
                    return v2;
                }
                if (purlin.LocationType == ePurlinLocationType.eOverPurlin)
                {
                    v2 = new Vector2(purlin.GroundDist, purlin.SuppHeight + offset);
                }
                return v2;
            }
            switch (point)
            {
                case eRotationPoint.eEave:
                    v2 = new Vector2(LayerDistance - Projection, EavesHeight);
                    return v2;

                case eRotationPoint.eRoofOutSide:
                    v2 = new Vector2(LayerDistance, GetCutPointHeight);
                    return v2;

                case eRotationPoint.eRidge:
                    v2 = new Vector2(LayerDistance + SectionWidth, GetCutPointHeight + SectionHeight);
                    return v2;
            }
            return v2;
        }

        /// <summary>
        /// atan2 of the absolute differences, so the result lies between 0 and 90°. Points with
        /// nearly the same x keep the current Pitch. Example: (0, 3) and (4, 5) give atan2(2, 4) ≈
        /// 26.57°.
        /// </summary>
        private double ComputePitch(eRotationPoint adjustedPoint, eRotationPoint referencePoint, TemplatePurlin purlin, double offset, double newValue)
        {
            Vector2 adjusted = GetRotationPoint(adjustedPoint, newValue, purlin, offset);
            Vector2 reference = GetRotationPoint(referencePoint, purlin, offset);
            double dy = Torvolio.CyMath.Util.Abs(adjusted.y - reference.y);
            double dx = Torvolio.CyMath.Util.Abs(adjusted.x - reference.x);
            if (Torvolio.CyMath.Util.Abs(dx) < 1E-05)
            {
                return Pitch;
            }
            return Torvolio.CyMath.Util.Atan2(dy, dx);
        }

        /// <summary>
        /// Same calculation for two purlin points, each with its own offset.
        /// </summary>
        private double ComputePitch(TemplatePurlin adjustedPurlin, TemplatePurlin referencePurlin, double adjustedOffset, double referenceOffset, double newValue)
        {
            Vector2 adjusted = GetRotationPoint(eRotationPoint.eCentrePurlin, newValue, adjustedPurlin, adjustedOffset);
            Vector2 reference = GetRotationPoint(eRotationPoint.eCentrePurlin, referencePurlin, referenceOffset);
            double dy = Torvolio.CyMath.Util.Abs(adjusted.y - reference.y);
            double dx = Torvolio.CyMath.Util.Abs(adjusted.x - reference.x);
            if (Torvolio.CyMath.Util.Abs(dx) < 1E-05)
            {
                return Pitch;
            }
            return Torvolio.CyMath.Util.Atan2(dy, dx);
        }



		/// <summary>
		/// After a pitch change, re-fits the dependent values around the pivot. With an inferior
		/// purlin, ComputeInfPur moves it; otherwise an eave pivot re-derives Projection and any
		/// other pivot re-derives EavesHeight.
		/// </summary>
		public			void				ComputeAfterCreaseRotation				(eRotationPoint rotationPoint, Vector2 centerOfRotation)
		{
			if(rotationPoint == eRotationPoint.eRidgePurlin && ParentSection.RidgePurlin != null)
			{ // Correction to get refpoint also at ridgetype 'cut', render
				Line2	l1	= GetCreaseLine(centerOfRotation, false).CreateParallel(-ParentSection.RidgePurlin.PlumbDis);
				centerOfRotation	= l1.PerpendicularPoint(centerOfRotation);
			}
			if(InfPurlin != null)
			{
				ComputeInfPur(centerOfRotation);
			}
			else
			{
                if (rotationPoint == eRotationPoint.eEave)
                {// Corection for crease (offset)
                    ComputeProjectionByEave();
                } else {
                    ComputeEaveByRefPoint(centerOfRotation);
                }
			}
		}

		/// <summary>
		/// Plumb distance square to the slope from a vertical one: 0.1155 at 30° gives 0.1.
		/// </summary>
		public		static		double				CalcPlumbDistance				(double pitch, double verticalPlumbDis)
		{
			return Util.Cos(pitch) * verticalPlumbDis;
		}

		/// <summary>
		/// Only eave, ridge and roof-outside lie on the crease itself; purlin points are found
		/// through their purlin.
		/// </summary>
		public		static		bool				IsPointOnCrease					(eRotationPoint rotPoint)
		{
			switch(rotPoint)
			{
				case eRotationPoint.eEave:
				case eRotationPoint.eRidge:
				case eRotationPoint.eRoofOutSide:
				{
					return true;
				}
				default:
				{
					return false;
				}
			}
		}

		#region Properties of Crease
		public		CyRoofCreaseBase			DoubleRoofCreaseReference
		{
			get
			{
				return mDoubleRoofCreaseReference;
			}
			set
			{
				mDoubleRoofCreaseReference	=	value;
			}
		}

		public		CyRoofCreaseBase			DoubleRoofCreaseReferenceBottom
		{
			get
			{
				return mDoubleRoofCreaseReferenceBottom;
			}
			set
			{
				mDoubleRoofCreaseReferenceBottom	=	value;
			}
		}

		public HallPurlins HallPurlins
		{
			get
			{
				return mHallPurlins;
			}
			set
			{
				mHallPurlins	=	value;
			}
		}

		/// <summary>
		/// First cladding with Create set, in the order trapezoid, corrugated, standing seam; null
		/// when none is set.
		/// </summary>
		public	ISheetProfileData	CurrentSheetProfileData
		{
			get
			{
				if(mTrapezCladding != null && mTrapezCladding.Create)
				{
					return mTrapezCladding;
				}
				else if(mCorrugatedSheetCladding != null && mCorrugatedSheetCladding.Create)
				{
					return mCorrugatedSheetCladding;
				}
				else if(mStandingSeamCladding != null && mStandingSeamCladding.Create)
				{
					return mStandingSeamCladding;
				}
				return null;
			}
		}

		public TrapezProfileData		TrapezCladding
		{
			get
			{
				return mTrapezCladding;
			}
			set
			{
				mTrapezCladding				=	value;
			}
		}

		public CorrugatedSheetCladdingData		CorrugatedSheetCladding
		{
			get
			{
				return mCorrugatedSheetCladding;
			}
			set
			{
				mCorrugatedSheetCladding				=	value;
			}
		}

        public StandingSeamData StandingSeamCladding
        {
            get
            {
                return mStandingSeamCladding;
            }
            set
            {
                mStandingSeamCladding = value;
            }
        }

		public Guid			BaseObjectReference
		{
			get
			{
				return mBaseObjectReference;
			}
			set
			{
				mBaseObjectReference	=	value;
			}
		}

		/// <summary>
		/// True only when the first purlin is to be created. No purlins, or any exception, give
		/// false.
		/// </summary>
		public bool	IsPurlinGarret
		{
			get
			{
				try
				{
					if(Purlins.Count < 1)
					{
						return false;
					}
					else if(Purlins[0].ToCreate)
					{
						return true;
					}
					else
					{
						return false;
					}
				}
				catch
				{
					return false;
				}
			}
		}

		/// <summary>
		/// True whenever the section holds more than one crease.
		/// </summary>
		public bool	IsGarret
		{
			get
			{
				if(ParentSection.RoofCreases.Count == 1)
				{
					return false;
				}
				return true;
			}
		}

		public bool				WithGarretRoofPurlin
		{
			get
			{
				return		mWithGarretRoofPurlin;
			}
			set
			{
				mWithGarretRoofPurlin = value;
			}
		}

		public double		LayerDistance
		{
			get
			{
				return		mLayerDistance;
			}
			set
			{
				mLayerDistance = value;
			}
		}

		/// <summary>
		/// Height at the crease's cut point; verge creases use LayerHeight.
		/// </summary>
		public double GetCutPointHeight
		{
			get
			{
				return (IsVerge?LayerHeight:(LayerHeight + Util.Tan(Pitch) * mLayerDistance));
			}
		}

		public double		LayerHeight
		{
			get
			{
				return		mLayerHeight;
			}
			set
			{
				mLayerHeight = value;
			}
		}

		public override double		EavesHeight
		{
			get
			{
				return		mEavesHeight;
			}
			set
			{
				mEavesHeight = value;
			}
		}

		public double		SectionWidth
		{
			get
			{
				return		mSectionWidth;
			}
			set
			{
				mSectionWidth = value;
			}
		}

		/// <summary>
		/// Computed on each read, unlike the value ComputeHeight stores.
		/// </summary>
		public double		SectionHeight
		{
			get
			{
				return		SectionWidth * Util.Tan(this.Pitch);
			}
		}

		public	Crease		JointedCrease
		{
			get
			{
				return mJointedCrease;
			}
			set
			{
				mJointedCrease	=	value;
			}
		}

		public 	bool		EavesHeightFix
		{
			get
			{
				return		mEavesHeightFix;
			}
			set
			{
				mEavesHeightFix = value;
			}
		}

		public EavesBoard				EavesBoard
		{
			get
			{
				return mEavesBoard;
			}
			set
			{
				mEavesBoard = value;
			}
		}

		/// <summary>
		/// Setting the overhang also sets the battens' projection when battens exist.
		/// </summary>
		public override double			Overhang
		{
			get
			{
				return		base.Overhang;
			}
			set
			{
				base.Overhang	=	value;
				if(mBattens != null)
				{
					mBattens.ProjectionAbout = value;
				}
			}
		}

		/// <summary>
		/// Sets the overhang without touching the battens.
		/// </summary>
		public double OverhangNotAbout
		{
			set
			{
				base.Overhang = value; 
			}
		}

		public Battens			Battens
		{
			get
			{
				return mBattens;
			}
			set
			{
				mBattens = value;
			}
		}

		public TiePieceCollection		TiePieces
		{
			get
			{
				return mTiePieces;
			}
			set
			{
				mTiePieces = value;
			}
		}

		/// <summary>
		/// Supporting purlin under this crease. The first crease gets the section's inferior
		/// purlin, and a later crease with WithGarretRoofPurlin gets the previous crease's purlin
		/// when that crease has exactly one. Otherwise null.
		/// </summary>
		public TemplatePurlin			InfPurlin
		{
			get
			{
				int		id	=	ParentSection.RoofCreases.IndexOf(this);
				if(id == 0)
				{
					return ParentSection.InferiorPurlin;
				}
				else
				{
					if(WithGarretRoofPurlin && ((ParentSection.RoofCreases[id-1] as Crease).Purlins.Count) == 1)
					{
						return ((ParentSection.RoofCreases[id-1] as Crease).Purlins[0]) as TemplatePurlin;
					}
					else
					{
						return null;
					}
				}
			}
		}

		/// <summary>
		/// -1 without a parent section; otherwise the position in the parent's crease list.
		/// </summary>
		public int			CreaseIndex
		{
			get
			{
				if(ParentSection == null)
				{
					return -1;
				}
				return ParentSection.RoofCreases.IndexOf(this);
			}
		}

        public bool WithDoubleRoof
        {
            get
            {
                return this.mWithDoubleRoof;
            }
            set
            {
                this.mWithDoubleRoof = value;
            }
        }

        public double DoubleRoofHeight
        {
            get
            {
                return this.mDoubleRoofHeight;
            }
            set
            {
                this.mDoubleRoofHeight = value;
            }
        }

        public double DoubleRoofWidth
        {
            get
            {
                return this.mDoubleRoofWidth;
            }
            set
            {
                this.mDoubleRoofWidth = value;
            }
        }

        public double DoubleRoofCutProjection
        {
            get
            {
                return this.mDoubleRoofCutProjection;
            }
            set
            {
                this.mDoubleRoofCutProjection = value;
            }
        }

        public double DoubleRoofDistance
        {
            get
            {
                return this.mDoubleRoofDistance;
            }
            set
            {
                this.mDoubleRoofDistance = value;
            }
        }

        public double DoubleRoofGroundDistance
        {
            get
            {
                return this.mDoubleRoofGroundDistance;
            }
            set
            {
                this.mDoubleRoofGroundDistance = value;
            }
        }

		public	object		Tag
		{
			get
			{
				return mTag;
			}
			set
			{
				mTag = value;
			}
		}

		/// <summary>
		/// Fastening lines come from the matching crease found by BaseObjectReference, and each
		/// axis type picks one of its line sets. Lathing lines exist only for trapezoid or standing
		/// seam cladding. An unhandled type gives an empty list, and so does any exception, such as
		/// when no match is found.
		/// </summary>
		public override Line3List GetFasteningLines(eRoofCreaseAxisType axisType)
		{
			try
			{
				BaseRoofCrease c	=	
					(ParentRoofElement as BaseRoofShape).FindRoofCrease(BaseObjectReference);
				Line3List l		=	new Line3List();

				switch(axisType)
				{
					case eRoofCreaseAxisType.eHorizontal:
					{
						c.GetAufholzHorizontal(l); break;
					}
					case eRoofCreaseAxisType.eRafterEdgeLower:
					{ 
						c.GetAufholzVertical(l); break;
					}
					case eRoofCreaseAxisType.eRafterEdgeUpper:
					{
						c.GetAufholzVertical2(l); break;
					}
					case eRoofCreaseAxisType.eWall:
					{
						c.GetAufholzPlumb(l); break;
					}
					case eRoofCreaseAxisType.eLathing:
					{
						if(TrapezCladding.Create)
						{
							c.GetAufholzLathing(l);
						}
						else if(StandingSeamCladding.Create)
						{
							c.GetAufholzStandingSeamLathing(l);
						}
						break;
					}
				}

				return l;
			}
			catch
			{
				return new Line3List();
			}
		}

		/// <summary>
		/// returns the building site zone "zone" under the position "pos". If no building site zone is underneath
		/// pos, the empty string is returned.
		/// </summary>
		/// <param name="pos">Position (in construction coordinates) to check</param>
		/// <returns>Building Site Zone or the empty string.</returns>
		public override string GetWindZoneUnderPos(Vector2 pos)
		{
			// The lookup goes through the matching crease found by BaseObjectReference; any
			// failure gives the empty result.
			try
			{
                return (ParentRoofElement as BaseRoofShape).FindRoofCrease(BaseObjectReference).GetWindZoneUnderPos(pos);
				
			}
			catch
			{
				return "";
			}
		}

		#endregion
	}
}
