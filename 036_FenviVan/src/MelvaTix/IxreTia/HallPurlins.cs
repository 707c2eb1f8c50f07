/*
 * Keeps the purlin settings for one parent Crease, derives the purlin spacing from the rafter
 * length and lays the purlins out along it. Compute or SetDividerCount store mPurlinDistance and
 * mCntDividers. CreatePurlinAxis and CreateLocal then step along the rafter by that spacing from
 * the first-purlin offset to the ridge position, adding rays or rectangles plus vertical system
 * lines. Create runs CreateLocal and moves the local polygons onto the pitched rafter with a
 * matrix, optionally mirrored. Every layout method needs ParentCrease set. The values persist
 * through ISerializable and, apart from the spacing and count, through a "HallPurlinsProperties"
 * config category.
 */
using System;
using System.Runtime.Serialization ;

using Torvolio.CyMath ;
using Torvolio.CyMath.Geo2D ;
using Torvolio.CyMath.Collections ;

using Torvolio.CyNcStruct ;
using Torvolio.CyNcStruct.Lib3D ;
using Torvolio.CyGUI.Base ;
using Torvolio.PrilaZo.Configuration ;

namespace FenviVan.MelvaTix.IxreTia
{
	[ Serializable ]
	public class HallPurlins : ICloneable, ISerializable, ICyDialogDefaultsProvider 
	{
		//-----------------------------------------------
		#region Member Variables
		double	mPurlinDistance ;
		double	mCircaPurlinDistance ;
		double	mRoofDistance ;
		double	mRidgePurlinDistance ;
		double	mFirstPurlinDistance ;
		double	mPurlinWidth ;
		double	mPurlinHeight ;
		int		mTypVarValue ; // 0 - auf dem Sparrenkopf, 2 auf dem Sparrenfuﬂ

		public double PurlinDistance
		{
			get
			{
				return mPurlinDistance ;
			}
			set
			{
				mPurlinDistance = value ;
			}
		}
		public double CircaPurlinDistance
		{
			get
			{
				return mCircaPurlinDistance ;
			}
			set
			{
				mCircaPurlinDistance = value ;
			}
		}
		public double RoofDistance
		{
			get
			{
				return mRoofDistance ;
			}
			set
			{
				mRoofDistance = value ;
			}
		}
		public double RidgePurlinDistance
		{
			get
			{
				return mRidgePurlinDistance ;
			}
			set
			{
				mRidgePurlinDistance = value ;
			}
		}
		public double FirstPurlinDistance
		{
			get
			{
				return mFirstPurlinDistance ;
			}

			set
			{
				mFirstPurlinDistance = value ;
			}
		}
		public double PurlinWidth
		{
			get
			{
				return mPurlinWidth ;
			}
			set
			{
				mPurlinWidth = value ;
			}
		}
		public double PurlinHeight
		{
			get
			{
				return mPurlinHeight ;
			}
			set
			{
				mPurlinHeight = value ;
			}
		}
		public int TypVarValue
		{
			get
			{
				return mTypVarValue ;
			}
			set
			{
				mTypVarValue = value ;
			}
		}
		/// <summary>
		/// Stays −1 until SetDividerCount or Compute(double) stores a count. CopyValues copies it,
		/// but it is not serialized.
		/// </summary>
		int mCntDividers = -1 ;
		public int CntDivders
		{ 
			get
			{ 
				return mCntDividers ; 
			} 
			set
			{ 
				mCntDividers = value ; 
			} 
		} 
	
		// Erzeugt die Pfetten (ja/nein)
		bool mCreate ;
		public bool CreateHallPurlin
		{
			get
			{
				return mCreate ;
			}
			set
			{
				mCreate = value ;
			}
		}
		// Zugehˆriger Sparren
		Crease mParentCrease ;
		/// <summary>
		/// The layout methods read Pitch, SectionWidth and Overhang from it, and Create also reads
		/// LayerDistance, LayerHeight, Rafter and ParentSection. It is set only by the first
		/// constructor or this setter, never by copying or deserializing.
		/// </summary>
		public Crease ParentCrease
		{
			get
			{
				return mParentCrease ;
			}
			set
			{
				mParentCrease = value ;
			}
		}
		
		// Additionally tag object
		object mTag ;
		public object Tag
		{
			get
			{
				return mTag ;
			}
			set
			{
				mTag = value ;
			}
		}

		/// <summary>
		/// Only stored, copied, serialized and written to the defaults; no geometry in this class
		/// reads the two coupling values.
		/// </summary>
		double mCouplingOverlapping = 1.0 ;
		public double CouplingOverlapping 
		{ 
			get	{ return mCouplingOverlapping ; } 
			set	{ mCouplingOverlapping = value ; } 
		} 
		double mCouplingJoinDistance = 0.12 ;
		public double CouplingJoinDistance 
		{ 
			get	{ return mCouplingJoinDistance ; } 
			set	{ mCouplingJoinDistance = value ; } 
		} 
		#endregion

		//-----------------------------------------------
		#region Constructors
		public HallPurlins( Crease parentCrease )
		{
			// Default-Werte
			mPurlinDistance = 1.25 ;	// Pfettenabstand
			// mPurlinDistance also starts at 1.25 but is overwritten by Compute or
			// SetDividerCount, which the layout loops rely on.
			mCircaPurlinDistance = 1.25 ;	// Zirka-Pfettenabstand
			mRoofDistance = 0.0 ;		// Dachabstand
			mPurlinWidth = 0.12 ;	// Pfettenbreite
			mPurlinHeight = 0.24 ;	// Pfettenhˆhe
			mTypVarValue = 0 ;		// 0=oben 2=unten
			mCreate = false ;	// Pfetten gehˆren nicht in den Tragwerksplan

			// The first and ridge offsets start equal to the purlin width, 0.12.
			mRidgePurlinDistance = mPurlinWidth ;		// Firstpfettenposition 
			mFirstPurlinDistance = mPurlinWidth ;		// Erste Pfettenposition 

			mParentCrease = parentCrease ;
		}

		/// <summary>
		/// Leaves mParentCrease null because CopyValues does not copy it, so it must be set before
		/// any layout call.
		/// </summary>
		public HallPurlins( HallPurlins source )
		{
			CopyValues( source ) ;
		}

		#region Serialization Support

		/// <summary>
		/// The keys up to "Create" must be present or this throws. The two coupling keys are
		/// optional, so streams without them keep the initializer values 1.0 and 0.12. Parent
		/// crease, tag and divider count are not in the stream.
		/// </summary>
		protected HallPurlins( SerializationInfo info, StreamingContext context )
		{
			mPurlinDistance = ( double )info.GetValue( "PurlinDistance", typeof(double) ) ;
			mCircaPurlinDistance = ( double )info.GetValue( "CircaPurlinDistance", typeof(double) ) ;
			mRoofDistance = ( double )info.GetValue( "RoofDistance", typeof(double) ) ;
			mRidgePurlinDistance = ( double )info.GetValue( "RidgePurlinDistance", typeof(double) ) ;

			mFirstPurlinDistance = ( double )info.GetValue( "FirstPurlinDistance", typeof(double) ) ;
			mPurlinWidth = ( double )info.GetValue( "PurlinWidth", typeof(double) ) ;
			mPurlinHeight = ( double )info.GetValue( "PurlinHeight", typeof(double) ) ;
			mTypVarValue = ( int )info.GetValue( "TypVarValue", typeof(int) ) ;

			mCreate = ( bool )info.GetValue( "Create", typeof(bool) ) ;
			try
			{
				mCouplingOverlapping = ( double )info.GetValue( "couplingOverlapping", typeof(double) ) ;
				mCouplingJoinDistance = ( double )info.GetValue( "couplingJoinDistance", typeof(double) ) ;
			}
			catch {}
		}
		#endregion

		#endregion

		//-----------------------------------------------
		#region public Methods
		public object Clone()
		{
			// Shares the Tag reference with this object and has no parent crease.
			return new HallPurlins( this ) ;
		}

		#region ICyDialogDefaultsProvider Members
		public bool ReadDefaults( CyDialogDefaultsEventArgs eventArgs )
		{
			bool	bRet = true ;

			CyConfigCategory	oSection = eventArgs.ConfigCategory ;
			// Returns false only when no section is supplied. A missing "HallPurlinsProperties"
			// category changes nothing and still returns true.
			if ( oSection != null )
			{
				// Defaults are read from "HallPurlinsProperties", the category WriteDefaults
				// writes to. If the category is missing, nothing is changed and true is still
				// returned.
				CyConfigCategory	oCateg = oSection.FindCategory( "HallPurlinsProperties" ) ;
				if ( oCateg != null )
				{
					// Each option falls back to a fixed value when it is missing or null. These
					// fallbacks (0.1 for ridge, first and width; 0.2 for height and both
					// couplings; mCreate true) differ from the constructor's. The values are
					// unboxed, so each must be stored as exactly the cast type, as WriteDefaults
					// does.
					CyConfigOption	oOption = oCateg.Options[ "mCircaPurlinDistance" ] ;
					if ( oOption != null && oOption.Value != null )
						mCircaPurlinDistance = ( double )( oOption.Value ) ;
					else
						mCircaPurlinDistance = 1.25 ;

					oOption = oCateg.Options[ "mRoofDistance" ] ;
					if ( oOption != null && oOption.Value != null )
						mRoofDistance = ( double )( oOption.Value ) ;
					else
						mRoofDistance = 0.0 ;

					oOption = oCateg.Options[ "mRidgePurlinDistance" ] ;
					if ( oOption != null && oOption.Value != null )
						mRidgePurlinDistance = ( double )( oOption.Value ) ;
					else
						mRidgePurlinDistance = 0.1 ;

					oOption = oCateg.Options[ "mFirstPurlinDistance" ] ;
					if ( oOption != null && oOption.Value != null )
						mFirstPurlinDistance = ( double )( oOption.Value ) ;
					else
						mFirstPurlinDistance = 0.1 ;

					oOption = oCateg.Options[ "mPurlinWidth" ] ;
					if ( oOption != null && oOption.Value != null )
						mPurlinWidth = ( double )( oOption.Value ) ;
					else
						mPurlinWidth = 0.1 ;

					oOption = oCateg.Options[ "mPurlinHeight" ] ;
					if ( oOption != null && oOption.Value != null )
						mPurlinHeight = ( double )( oOption.Value ) ;
					else
						mPurlinHeight = 0.2 ;

					oOption = oCateg.Options[ "mTypVarValue" ] ;
					if ( oOption != null && oOption.Value != null )
						mTypVarValue = ( int )( oOption.Value ) ;
					else
						mTypVarValue = 0 ;

					oOption = oCateg.Options[ "mCreate" ] ;
					if ( oOption != null && oOption.Value != null )
						mCreate = ( bool )( oOption.Value ) ;
					else
						mCreate = true ;

					oOption = oCateg.Options[ "couplingOverlapping" ] ;
					if ( oOption != null && oOption.Value != null )
						mCouplingOverlapping = ( double )( oOption.Value ) ;
					else
						mCouplingOverlapping = 0.2 ;
					oOption = oCateg.Options[ "couplingJoinDistance" ] ;
					if ( oOption != null && oOption.Value != null )
						mCouplingJoinDistance = ( double )( oOption.Value ) ;
					else
						mCouplingJoinDistance = 0.2 ;

					
				}
			}
			else
			{
				bRet = false ;
			}
			return bRet;
		}

		public bool WriteDefaults( CyDialogDefaultsEventArgs eventArgs )
		{
			bool	bRet = true ;

			CyConfigCategory	oSection = eventArgs.ConfigCategory ;
			if ( oSection != null )
			{
				// Creates the category on first write so that a later ReadDefaults finds it.
				// mPurlinDistance is not written, since it is derived by Compute.
				CyConfigCategory	oCateg = oSection.FindCategory( "HallPurlinsProperties" ) ;
				if ( oCateg == null )
				{
					oCateg = new CyConfigCategory( "HallPurlinsProperties" ) ;
					oSection.Categories.Add( oCateg ) ;
				}
				CyConfigOption	oOption = oCateg.Options[ "mCircaPurlinDistance", true ] ;
				if ( oOption != null )
					oOption.Value = mCircaPurlinDistance ;
				
				oOption = oCateg.Options[ "mRoofDistance", true ] ;
				if ( oOption != null )
					oOption.Value = mRoofDistance ;

				oOption = oCateg.Options[ "mRidgePurlinDistance", true ] ;
				if ( oOption != null )
					oOption.Value = mRidgePurlinDistance ;

				oOption = oCateg.Options[ "mFirstPurlinDistance", true ] ;
				if ( oOption != null )
					oOption.Value = mFirstPurlinDistance ;

				oOption = oCateg.Options[ "mPurlinWidth", true ] ;
				if ( oOption != null )
					oOption.Value = mPurlinWidth ;

				oOption = oCateg.Options[ "mPurlinHeight", true ] ;
				if ( oOption != null )
					oOption.Value = mPurlinHeight ;

				oOption = oCateg.Options[ "mCreate", true ] ;
				if ( oOption != null )
					oOption.Value = mCreate ;

				oOption = oCateg.Options[ "mTypVarValue", true ] ;
				if ( oOption != null )
					oOption.Value = mTypVarValue ;


				oOption = oCateg.Options[ "couplingJoinDistance", true ];
				if (oOption != null)
					oOption.Value = mCouplingJoinDistance ;
				oOption = oCateg.Options[ "couplingOverlapping", true ];
				if (oOption != null)
					oOption.Value = mCouplingOverlapping ;
			}
			else
			{
				bRet = false ;
			}
			return bRet;
		}
		#endregion

		#region CustomSerialization

		/// <summary>
		/// The key names must stay identical to those read by the deserialization constructor.
		/// </summary>
		public void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			info.AddValue( "PurlinDistance", mPurlinDistance ) ;
			info.AddValue( "CircaPurlinDistance", mCircaPurlinDistance ) ;
			info.AddValue( "RoofDistance", mRoofDistance ) ;
			info.AddValue( "RidgePurlinDistance", mRidgePurlinDistance ) ;

			info.AddValue( "FirstPurlinDistance", mFirstPurlinDistance ) ;
			info.AddValue( "PurlinWidth", mPurlinWidth ) ;
			info.AddValue( "PurlinHeight", mPurlinHeight ) ;
			info.AddValue( "TypVarValue", mTypVarValue ) ;

			info.AddValue( "Create", mCreate ) ;
			info.AddValue( "couplingOverlapping", mCouplingOverlapping ) ;
			info.AddValue( "couplingJoinDistance", mCouplingJoinDistance ) ;
		}
		#endregion 

		#endregion

		//-----------------------------------------------
		#region Pfetten - Erzeugung
		public void CopyValues( HallPurlins source )
		{
			// Copies every value except mParentCrease; the Tag reference is shared, not
			// duplicated.
			mPurlinDistance = source.mPurlinDistance ;
			mCircaPurlinDistance = source.mCircaPurlinDistance ;
			mRoofDistance = source.mRoofDistance ;
			mRidgePurlinDistance = source.mRidgePurlinDistance ;
			mFirstPurlinDistance = source.mFirstPurlinDistance ;
			mPurlinWidth = source.mPurlinWidth ;
			mPurlinHeight = source.mPurlinHeight ;
			mTypVarValue = source.mTypVarValue ;
			mCntDividers = source.mCntDividers ;
			mCreate = source.mCreate ;
		
			mCouplingJoinDistance = source.mCouplingJoinDistance ;
			mCouplingOverlapping = source.mCouplingOverlapping ;
			mTag = source.mTag ;
		}

		// Erzeugt die Pfetten f¸r den gesetzten Sparren
		public bool SetDividerCount( int cnt )
		{
			// Dereferences mParentCrease without a null check.
			if ( cnt < 1 )
				return false ;

			// Berechnung der Sparrenlaenge
			double		dCos = Util.Cos( mParentCrease.Pitch) ;
			if ( Util.Abs( dCos ) < 0.00001 )
				return false ;

			// The horizontal run divided by the cosine of the pitch gives the sloped length. For
			// example, a run of 5.196 with a cosine of 0.866 gives 6.0.
			double		dRafterLen = ( mParentCrease.SectionWidth + mParentCrease.Overhang ) / dCos ;
			double		d1st = mFirstPurlinDistance ;
			double		dRidge = mRidgePurlinDistance ;
			double		dRest = dRafterLen - d1st - dRidge ;

			// Rejects the count when the span left between the first and ridge offsets is narrower
			// than one purlin.
			if ( dRest < PurlinWidth )
				return false ;

			// Example: a rest of 5.76 and cnt 4 give a spacing of 1.44. Then 1.44 / 0.05 truncates
			// to 28, plus 1 gives 29, so CircaPurlinDistance becomes 1.45, the next 5 cm step
			// above.
			PurlinDistance = dRest / cnt ;    
			int		iSteps = ( int )( PurlinDistance / 0.05 ) + 1 ;
			CircaPurlinDistance = iSteps * 0.05 ;

			mCntDividers = cnt ;
			return true ;
		}

		// Erzeugt Position der Pfetten fuer den gesetzten Sparren
		public bool Compute()
		{
			try
			{
				// Berechnung der Sparrenlaenge
				double		dCos = Util.Cos( mParentCrease.Pitch) ;
				if ( Util.Abs( dCos ) < 0.00001 )
					return false ;

				double		dRafterLen = ( mParentCrease.SectionWidth + mParentCrease.Overhang ) / dCos ;

				return Compute( dRafterLen ) ;
			}
			catch ( Exception e )
			{
				Globals.ShowError(e);
				return false ;
			}
		}   

		// Erzeugt Position der Pfetten fuer den gewuenschten Sparren
		public bool Compute( double rafterLen )
		{
			try
			{
				// Preset to 1e99 so that when no step count results, the stepping loops in
				// CreateLocal and CreatePurlinAxis add no intermediate purlins, only the first and
				// ridge ones.
				mPurlinDistance = 1e99 ;
				double		d1st = mFirstPurlinDistance ;
				double		dRidge = mRidgePurlinDistance ;
				double		dRest = rafterLen - dRidge - d1st ;

			
				// Example: rafter 6.0 with both offsets 0.12 gives a rest of 5.76. Then 5.76 /
				// (1.25 + 0.025) + 1 is about 5.52, truncated to 5, so mPurlinDistance becomes
				// 1.152. The extra 0.025 makes a span slightly over the target still round down.
				int		iSteps = ( int )( dRest / ( mCircaPurlinDistance + 0.025) + 1.0)  ;
				// Reached when dRest is negative, that is when the two offsets exceed the rafter
				// length.
				if ( iSteps < 1 )
				{
					// Keine Pfettenliste
					mPurlinDistance = 1e99 ;
					return true ;
				}

				mCntDividers = iSteps ;
				mPurlinDistance = dRest / iSteps ;
				return true ;
			}
			catch ( Exception e )
			{
				Globals.ShowError(e);
				return false ;
			}
		}   

		/// <summary>
		/// Puts the position along the rafter into the ray's second coordinate and the height into
		/// its third, pointing along the first axis. The width and height arguments are unused.
		/// </summary>
		RayXYZ purlinAxis( double x, double z, double width, double height )
		{
			return new RayXYZ( 0.0, x, z, 1.0, 0.0, 0.0 ) ;
		}

		// Erzeugt die Pfettenachsen
		public bool CreatePurlinAxis( RayXYZArray axisArray1, RayXYZArray axisArray2 )
		{
			try
			{
				// Hoehe der Achse
				double      dHeight = PurlinHeight ;
				double      dWidth = PurlinWidth ;

				// Berechnung der Sparrenlaenge
				double      dCos = Util.Cos( mParentCrease.Pitch ) ;
				if ( Util.Abs( dCos ) < 0.00001 )
					return false ;
				double		dRafterLen = ( mParentCrease.SectionWidth + mParentCrease.Overhang ) / dCos ;
				double		d1st = mFirstPurlinDistance ;
				// The ridge purlin sits mRidgePurlinDistance before the rafter's end, unlike d1st,
				// which is measured from its start.
				double		dRidge = dRafterLen - mRidgePurlinDistance ;
				double      dZPos = 0.0 ;
				bool        bDouble = false ;
				// Mode 0 places purlins in pairs, half a width either side of each position. Mode
				// 2 lowers them by the purlin height. Any other value gives single purlins at
				// height zero.
				switch ( mTypVarValue )
				{
					case 0 : 
						bDouble = true ;
						break ;
					case 2 :
						dZPos = -dHeight ;
						break ;
				}
				dZPos += RoofDistance ;
            
				// Erster Balken 
				if ( mFirstPurlinDistance < dRidge )
				{
					if ( bDouble )
					{
						axisArray1.Add( purlinAxis( mFirstPurlinDistance - 0.5 * dWidth, dZPos, 
							dWidth, dHeight ) ) ;   
						axisArray2.Add( purlinAxis( mFirstPurlinDistance + 0.5 * dWidth, dZPos, 
							dWidth, dHeight ) ) ;   
					}
					else
					{
						axisArray1.Add( purlinAxis( d1st, dZPos, dWidth, dHeight ) ) ;;   
					}
				}
				// Pruefen Ende des Balkens
				if ( dRidge < d1st )
				{
					return true ;
				}
				// Zwishenbalken
				double      dXPos ;
				// The 0.001 margin keeps a rounding error from adding a duplicate at the ridge.
				// Example: d1st 0.12, step 1.152 and ridge 5.88 give 1.272, 2.424, 3.576 and
				// 4.728, and stop at 5.88.
				for ( dXPos = d1st + mPurlinDistance ; dXPos < dRidge - 0.001 ; dXPos += mPurlinDistance )
				{
					if ( bDouble )
					{
						axisArray1.Add( purlinAxis( dXPos - 0.5 * dWidth, dZPos, 
							dWidth, dHeight ) ) ;      
						axisArray2.Add( purlinAxis( dXPos + 0.5 * dWidth, dZPos, 
							dWidth, dHeight ) ) ;      
					}
					else
					{
						axisArray1.Add( purlinAxis( dXPos, dZPos, dWidth, dHeight ) ) ;      
					}
				}

				// The ridge purlin is always added once the early exit has been passed.
				if ( bDouble )
				{
					axisArray1.Add( purlinAxis( dRidge - 0.5 * dWidth, dZPos, 
						dWidth, dHeight ) ) ;   
					axisArray2.Add( purlinAxis( dRidge + 0.5 * dWidth, dZPos, 
						dWidth, dHeight ) ) ;   
				}
				else
				{
					axisArray1.Add( purlinAxis( dRidge, dZPos, dWidth, dHeight ) ) ;   
				}
			}
			catch ( Exception e )
			{
				Globals.ShowError(e);
				return false ;
			}
			return true ;
		}

			// Erzeugt die Pfetten, Lokalsystem
		public bool CreateLocal( double width, double thickness, Poly2List polys, 
			Poly2List systemLines )
		{
			// Same layout as CreatePurlinAxis, but thickness replaces PurlinHeight for the mode-2
			// drop, and rectangles replace rays.
			try
			{

				// Berechnung der Sparrenlaenge
				double	dCos = Util.Cos( mParentCrease.Pitch) ;
				if ( Util.Abs( dCos ) < 0.00001 )
					return false ;

				double	dRafterLen = ( mParentCrease.SectionWidth + mParentCrease.Overhang ) / dCos ;
				double	d1st = mFirstPurlinDistance ;
				double	dRidge = dRafterLen - mRidgePurlinDistance ;
				double	dZPos = 0.0 ;
				bool	bDouble = false ;

				switch ( mTypVarValue )
				{
					case  0 : bDouble = true ;  break ;
					case  2 : dZPos = -thickness ; break ;
				}

				dZPos += RoofDistance ;

				// Systemline 
				systemLines.Add( GetSystemLine( 0.0, false ) ) ;
            
				// Erster Balken 
				if ( mFirstPurlinDistance < dRidge )
				{
					if ( bDouble )
					{
						polys.Add( getPurlinPoly( mFirstPurlinDistance-0.5*width, dZPos, 
							width, thickness ) ) ;   
						polys.Add( getPurlinPoly( mFirstPurlinDistance+0.5*width, dZPos, 
							width, thickness ) ) ;   
					}
					else
					{
						polys.Add( getPurlinPoly( mFirstPurlinDistance, dZPos, width, thickness ) ) ;   
					}
                
					systemLines.Add( GetSystemLine( mFirstPurlinDistance, true ) ) ;
				}

				// Pruefen Ende des Balkens
				if ( dRidge < d1st )
				{
					return true ;
				}
				// Zw¸schenbalken
				double dXPos ;
				for ( dXPos = d1st+mPurlinDistance ; dXPos<dRidge-0.001 ; dXPos+=mPurlinDistance )
				{
					if ( bDouble )
					{
						polys.Add( getPurlinPoly( dXPos-0.5*width, dZPos, 
							width, thickness ) ) ;      
						polys.Add( getPurlinPoly( dXPos+0.5*width, dZPos, 
							width, thickness ) ) ;      
					}
					else
					{
						polys.Add( getPurlinPoly( dXPos, dZPos, width, thickness ) ) ;      
					}
					systemLines.Add( GetSystemLine( dXPos, true ) ) ;
				}

				// Letzter Balken
				if ( bDouble )
				{
					polys.Add( getPurlinPoly( dRidge-0.5*width, dZPos, 
						width, thickness ) ) ;   
					polys.Add( getPurlinPoly( dRidge+0.5*width, dZPos, 
						width, thickness ) ) ;   
				}
				else
				{
					polys.Add( getPurlinPoly( dRidge, dZPos, width, thickness ) ) ;   
				}
				systemLines.Add( GetSystemLine( dRidge, true ) ) ;
				systemLines.Add( GetSystemLine( dRafterLen, false ) ) ;
			}
			catch ( Exception e )
			{
				// Unlike the other methods, this one logs the stack trace at debug level instead
				// of showing an error.
				Torvolio.PrilaZo.Logging.Log( this, e.StackTrace, Torvolio.PrilaZo.LoggingType.Debug ) ;
				return false ;
			}

			return true ;
		}

		
		// Erzeugt die Pfetten
		public bool Create( double dPos, bool bMirrow, 
			Poly2List Polys, Poly2List axisList )
		{
			// Returns false without adding anything when creation is switched off or there is no
			// parent crease.
			try
			{
				// Soll Latte ¸berhaupt gebildet werden
				if ( !mCreate )
					return false ;

				// Mˆgliche Fehlerquellen pr¸fen
				if ( mParentCrease == null )
					return false ;
            
				// Lokale Polygone langen
				if ( !CreateLocal( PurlinWidth, PurlinHeight, Polys, axisList ) )
				{
					return false ;
				}


				// Sparrenwinkel
				double	dAlpha = mParentCrease.Pitch ;
				// The horizontal position of the vertical line that the pitched sector line is
				// intersected with below.
				double	dSparrD = mParentCrease.LayerDistance - ParentCrease.Overhang ;
				if ( Util.Abs( Util.Cos(dAlpha) ) < 0.00001 )
					return false ;

				Vector2	vefMid = new Vector2() ;
				
				// Intersects the pitched line through LayerHeight with the vertical line at
				// dSparrD and takes the result into vefMid, which becomes the origin of the local
				// rafter system.
				getSectorLine().IntersectLine( new Line2( dSparrD, 100.0, dSparrD, 
					0.0 ), vefMid ) ;

				Vector2	vStart = new Vector2( vefMid ) ;

				// Matrix erstellen
				Matrix34	mMtx = Matrix34.RotationZ( Util.Cos(-dAlpha), 
					Util.Sin(-dAlpha) ) ;
            
				// Rotation by minus the pitch is followed by translation to the intersection
				// point, in that order of multiplication.
				mMtx *= Matrix34.Translation( vStart.x, vStart.y, 0.0 ) ;

				// When mirroring, a flip about the Y axis and a shift by dPos are appended.
				if ( bMirrow )
				{
					// Position horizontal auf Sparren
					mMtx *= Matrix34.RotationY( -1.0, 0.0 ) ;
					mMtx *= Matrix34.Translation( dPos, 0.0, 0.0 ) ;
				}            

				for ( int ni = 0 ; ni<Polys.Count ; ni++ )
				{
					// Each purlin rectangle carries the user Tag on its second point; after the
					// transform, the first point of the first rectangle and of the first system
					// line are tagged with this object.
					Polys[ni].Points[1].Tag = Tag ;
					SectionPair.PairMath.TransformPoly3( mMtx, Polys[ni] ) ; 
				}

				for ( int ni = 0 ; ni<axisList.Count ; ni++ )
				{
					SectionPair.PairMath.TransformPoly3( mMtx, axisList[ni] ) ; 
				}

				// Mit Matrix auf Sparren transformieren
				Section		oSection = ParentCrease.ParentSection as Section ;
				// The horizontal mirroring at the section's mirror position is applied when the
				// section is not itself flagged as mirroring.
				if ( !oSection.Mirroring )
				{
					SectionPair.PairMath.MirroringHor( false, 
						oSection.MirrorPosition, Polys ) ;

					SectionPair.PairMath.MirroringHor( false, 
						oSection.MirrorPosition, axisList ) ;
				}

				Polys[0].Points[0].Tag = this ;

				axisList[0].Points[0].Tag = this ;
			}
			catch ( Exception e )
			{
				Globals.ShowError(e);
				return false ;
			}        
			return true ;
		}
		#endregion

		//-----------------------------------------------
		// Hilfsfunktionen
		// fuer alpha=0: Pfettenbasis (0.0, Sparren.Hˆhe )
		//            und Pfettenspitze ( 1.0, Sparren.Hˆhe )
		private Line2	getSectorLine()
		{
			// Gives a unit-length line starting at (0, LayerHeight) in the pitch direction, or an
			// empty Line2 when the pitch is near vertical.
			double		dCos = Util.Cos(mParentCrease.Pitch) ;
			if ( Util.Abs( dCos ) < 0.00001 )
				return new Line2() ;
			double		dSin = Util.Sin(mParentCrease.Pitch) ;
    
			Line2		oLine = new Line2() ;

			oLine.p1.x	= 0.0 ;
			oLine.p1.y	= mParentCrease.LayerHeight ;

			oLine.p2.x	= oLine.p1.x + 1.0 * dCos ;
			oLine.p2.y	= oLine.p1.y + 1.0 * dSin ;

			return oLine ;
		}
 
		// Erzeugt ein Polygon fuer die Pfette
		private Poly2 getPurlinPoly( double x, double y, double w, double h )
		{
			// A rectangle centred horizontally on x, with its base at y and its top at y + h,
			// listed counter-clockwise.
			Poly2		oP = new Poly2() ;
			double		hw = w / 2 ;

			oP.Points.Add( new Vector2( x - hw, y ) ) ;
			oP.Points.Add( new Vector2( x + hw, y ) ) ;
			oP.Points.Add( new Vector2( x + hw, y + h ) ) ;
			oP.Points.Add( new Vector2( x - hw, y + h ) ) ;

			return oP ;
		}
     
		// Erzeugt ein Polygon f¸r die Systemlinie
		private Poly2 GetSystemLine( double x, bool dashedLine )
		{
			// The dashed flag is kept in the polygon's Tag. Dashed lines reach from 0.2 below the
			// rafter height to 0.5 above the purlin height; solid ones start at 0.05.
			Poly2	oP = new Poly2() ;
			oP.Tag = dashedLine ;
			if ( dashedLine )
			{
				oP.Points.Add( new Vector2( x, -mParentCrease.Rafter.Height - 0.2 ) ) ;
				oP.Points.Add( new Vector2( x, mPurlinHeight + 0.5 ) ) ;
			}
			else
			{
				oP.Points.Add( new Vector2( x, 0.05 ) ) ;
				oP.Points.Add( new Vector2( x, mPurlinHeight + 0.5 ) ) ;
			}
			return oP ;
		}
	}
}
