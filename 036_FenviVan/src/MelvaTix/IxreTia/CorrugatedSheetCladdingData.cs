/*-----------------------------------------------------------------------------
	Includes
-----------------------------------------------------------------------------*/
using System ;
using System.Runtime.Serialization ;
using Torvolio.CyMath ;
using Torvolio.CyMath.Collections ;
using Torvolio.CyGUI.Drawing ;
using Torvolio.CyMath.Geo2D ;
using Torvolio.CyGUI.Base ;
using Torvolio.PrilaZo.Configuration ;
namespace FenviVan.MelvaTix.IxreTia
{
	/// <summary>
	/// Holds the settings of one corrugated sheet profile (wave count, wave width and wave height
	/// in metres, and line properties for drawing) and turns them into a closed cross-section
	/// outline.
	/// </summary>
	[ Serializable ]
	public class CorrugatedSheetCladdingData : ISheetProfileData
	{
		eTrapezProfileTyp	tvType ;

		public eTrapezProfileTyp Type
		{
			get
			{
				return tvType ;
			}
			set
			{
				tvType = value ;
			}
		}

		string		tvName = "" ;

		public string Name
		{
			get
			{
				return tvName ;
			}

			set
			{
				tvName = value ;
			}
		}

		// Erzeugt die Trapezbleche (ja/nein)
		bool		tvbCreate ;

		public bool Create
		{
			get
			{
				return tvbCreate ;
			}

			set
			{
				tvbCreate = value ;
			}
		}

		LineProperties	tvcLineProps = new LineProperties() ;

		public LineProperties LineProps
		{
			get
			{
				return tvcLineProps ;
			}

			set
			{
				tvcLineProps = value ;
			}
		}

		double	tvdLedgeHeight = 0.028 ; // 28mm

		public double LedgeHeight
		{
			get
			{
				return tvdLedgeHeight ;
			}

			set
			{
				tvdLedgeHeight = value ;
			}
		}

		double	tvdLedgeWidth = 0.125 ; // 125mm

		public double LedgeWidth
		{
			get
			{
				return tvdLedgeWidth ;
			}

			set
			{
				tvdLedgeWidth = value ;
			}
		}

		int	tviCntSegments = 4 ;

		public int CntSegments
		{
			get
			{
				return tviCntSegments ;
			}

			set
			{
				tviCntSegments = value ;
			}
		}
		
		public CorrugatedSheetCladdingData()
		{
			init() ;
		}

		/// <summary>
		/// The field initializer has already created a LineProperties, so CopyValues copies into
		/// it. init is not called here, so the line look comes from the source.
		/// </summary>
		public CorrugatedSheetCladdingData( 
			CorrugatedSheetCladdingData source  )
		{
			CopyValues( source ) ;
		}

		/// <summary>
		/// A failure in the first block is swallowed: fields read before the failing key keep their
		/// read values, and the rest keep their initial values (empty name, 28 mm, 125 mm, 4
		/// waves). If the line properties cannot be read, the fresh LineProperties from the field
		/// initializer gets the blue solid look from init.
		/// </summary>
		protected CorrugatedSheetCladdingData( SerializationInfo info, 
			StreamingContext context )
		{
			try
			{
				tviCntSegments = ( int )info.GetValue( "PurlinDistance", typeof(int)) ;
				tvbCreate = ( bool )info.GetValue( "CircaPurlinDistance", typeof(bool)) ;
				tvdLedgeHeight = ( double )info.GetValue( "RoofDistance", typeof(double)) ;
				tvdLedgeWidth = ( double )info.GetValue( "FirstPurlinDistance", typeof(double)) ;

				tvName = ( string )info.GetValue( "PurlinWidth", typeof(string)) ;
				tvType = ( eTrapezProfileTyp )info.GetValue( "TypVarValue", typeof(int)) ;
			}
			catch
			{
			}
			try
			{
				tvcLineProps = ( LineProperties )info.GetValue( "LineProps", typeof(LineProperties)) ;
			}
			catch
			{
				init() ;
			}
		}

		/// <summary>
		/// Line properties are copied into this object's own LineProperties instead of taking over
		/// the source's reference. When the source has none, a new default instance is made,
		/// without init's colours.
		/// </summary>
		public void CopyValues( CorrugatedSheetCladdingData source ) 
		{
			tviCntSegments = source.CntSegments ;
			tvbCreate = source.Create ;
			tvdLedgeHeight = source.LedgeHeight ;
			tvdLedgeWidth = source.LedgeWidth ;
			tvName = source.Name ;
			tvType = source.Type ;
			if ( source.LineProps != null )
			{
				tvcLineProps.CopyValuesFrom( source.tvcLineProps ) ;
			}
			else
			{
				tvcLineProps = new LineProperties() ;
			}
		}

		public object Clone()
		{
			return new  CorrugatedSheetCladdingData( this ) ;
		}
		/// <summary>
		/// The wave width goes under two keys and the height under two. The deserialization
		/// constructor reads the width from "FirstPurlinDistance" and the height from
		/// "RoofDistance".
		/// </summary>
		public void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			info.AddValue( "PurlinDistance", tviCntSegments ) ;
			info.AddValue( "CircaPurlinDistance", tvbCreate ) ;
			info.AddValue( "RoofDistance", tvdLedgeHeight ) ;
			info.AddValue( "RidgePurlinDistance", tvdLedgeWidth ) ;
			info.AddValue( "FirstPurlinDistance", tvdLedgeWidth ) ;

			info.AddValue( "PurlinWidth", tvName ) ;
			info.AddValue( "PurlinHeight", tvdLedgeHeight ) ;
			info.AddValue( "TypVarValue", tvType ) ;

			info.AddValue( "LineProps", tvcLineProps ) ;
		}

		#region ICyDialogDefaultsProvider Members
		/// <summary>
		/// Only checks that a config category is supplied and returns false if not. No values are
		/// read; WriteDefaults below likewise writes nothing.
		/// </summary>
		public bool ReadDefaults( CyDialogDefaultsEventArgs eventArgs )
		{
			bool	bRet = true ;

			CyConfigCategory	oSection = eventArgs.ConfigCategory ;
			if ( oSection == null )
			{
				bRet = false ;
			}
			return bRet;
		}

		public bool WriteDefaults( CyDialogDefaultsEventArgs eventArgs )
		{
			bool	bRet = true ;

			CyConfigCategory	oSection = eventArgs.ConfigCategory ;
			if ( oSection == null )
			{
				bRet = false ;
			}
			return bRet;
		}
		#endregion


		/// <summary>
		/// Called by the default constructor and as the fallback when deserializing the line
		/// properties fails.
		/// </summary>
		void init() 
		{
			tvcLineProps.LineColor = System.Drawing.Color.Blue ;
			tvcLineProps.LineStyle = LineStyle.Solid ;
			tvcLineProps.PenStyle = PenStyle.Solid ;
		}

		public double ElementWidth
		{
			get
			{
				// Uses the raw properties, not the clamped values of CreateCrossSectionPoly. The
				// defaults give 4 × 0.125 = 0.5 m.
				return CntSegments * LedgeWidth ;
			}
		}

		/// <summary>
		/// The sheet's cross-section: CntSegments waves of LedgeWidth each, LedgeHeight from trough
		/// to crest (a cosine wave, 12 points a wave), 2 mm thick, centred on the origin like the
		/// other profiles.
		/// </summary>
		public Poly2 CreateCrossSectionPoly()
		{
			const double thickness = 0.002 ;
			const int pointsPerWave = 12 ;
			// A zero or negative wave count draws one wave. A width at or below zero becomes 1 mm,
			// so x / width never divides by zero. A negative height gives a flat sheet.
			int waves = Math.Max( 1, CntSegments ) ;
			double width = Math.Max( 0.001, LedgeWidth ) ;
			double height = Math.Max( 0.0, LedgeHeight ) ;
			int count = waves * pointsPerWave ;
			Poly2 poly = new Poly2() ;
			// Top edge, left to right: half the height times (1 − cos(2πx/w)), plus the thickness.
			// This is 0 at each wave start and the full height at mid-wave. With the defaults that
			// is 48 steps of about 10.4 mm, with the first crest at x = 0.0625.
			for ( int i = 0 ; i <= count ; i++ )
			{
				double x = i * width / pointsPerWave ;
				poly.Points.Add( new Vector2( x, 0.5 * height * ( 1.0 - Math.Cos( 2.0 * Math.PI * x / width ) ) + thickness ) ) ;
			}
			// The bottom edge runs back from right to left so the point list goes once around the
			// outline, giving 2·(count+1) points, 98 by default.
			for ( int i = count ; i >= 0 ; i-- )
			{
				double x = i * width / pointsPerWave ;
				poly.Points.Add( new Vector2( x, 0.5 * height * ( 1.0 - Math.Cos( 2.0 * Math.PI * x / width ) ) ) ) ;
			}
			// With the defaults this shifts by (−0.25, −0.015), so x spans −0.25 to 0.25 and y
			// spans −0.015 to 0.015.
			poly.Translate( 0.5 * -( waves * width ), 0.5 * -( height + thickness ) ) ;
			poly.Closed = true ;
			return poly ;
		}
	} 
}
