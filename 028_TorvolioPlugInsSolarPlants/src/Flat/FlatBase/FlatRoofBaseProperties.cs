/*
 * Abstract property set for flat-roof solar plants that adds a module name, a parent slope and an
 * isNewVersion flag to the base solar panel properties, and carries them through copying, dialog
 * copying and serialization. The copy constructor and CopyValuesTo both copy these three fields
 * through the private CopyTo; CopyValuesTo does so after the base class has copied its own values.
 * Loading reads the fields by version: moduleName only when the class version looked up for the
 * runtime type exceeds 103, and the other two only when the stored DataVersion exceeds 104. Saving
 * always writes all three and stamps DataVersion 105.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Serialization;


namespace Torvolio.PlugIns.SolarPlants.Flat.FlatBase
{
	[Serializable]
	[ ClassVersion( 105 ) ]
	public abstract class FlatRoofBaseProperties : BaseSolarPanelProperties, ISolarAreaPlantProperties
	{
		#region members

		/// <summary>
		/// GetObjectData writes this into DataVersion on every save, so newly saved data passes the
		/// DataVersion &gt; 104 check when it is loaded.
		/// </summary>
		private const int dataVersion = 105;

		/// <summary>
		/// True for instances built in code. The deserialization constructor resets it to false and
		/// restores it only from data with a stored flag.
		/// </summary>
		private bool isNewVersion = true;
		private string moduleName = string.Empty;

		#endregion members

		#region properties

		public abstract void InitRebuild();

		public abstract Type RowElementType
		{
			get;
		}

		public abstract Vector2 FieldSize
		{
			get;
		}

		public abstract double ModulProjectionHeight
		{
			get;
		}

		internal string ModuleName
		{
			get
			{
				return moduleName;
			}
			set
			{
				moduleName = value;
			}
		}

		internal bool IsNewVersion
		{
			get
			{
				return isNewVersion;
			}
			set
			{
				isNewVersion = value;
			}
		}

		/// <summary>
		/// Restored only from data whose DataVersion exceeds 104; older data leaves it at 0.
		/// </summary>
		private double parentSlope = 0;
		internal double ParentSlope
		{
			get
			{
				return parentSlope;
			}

			set
			{
				parentSlope = value;
			}
		}

		#endregion properties

		#region construction & disposal

		protected FlatRoofBaseProperties()
			: this( typeof( BaseSolarPanel ), 0 )
		{
		}

		protected FlatRoofBaseProperties( Type _panelType, int _dataVersion )
			: base( _panelType, _dataVersion )
		{
		}

		protected FlatRoofBaseProperties( FlatRoofBaseProperties source )
			: base( source )
		{
			// base(source) has already run when this check is reached.
			if ( source == null )
			{
				throw new BaseArgumentNullException( "source" );
			}
			source.CopyTo( this );
		}

		protected FlatRoofBaseProperties( SerializationInfo info, StreamingContext context )
			: base( info, context )
		{
			// Loaded data counts as old unless a stored flag says otherwise.
			isNewVersion = false;
			try
			{
				// Compares the class version looked up for the runtime type name, not the stored
				// DataVersion, against 103.
				if ( Torvolio.PrilaZo.Serialization.Util.GetCurrentClassVersion( GetType().FullName ) > 103 )
				{
					moduleName = info.GetString( "moduleName" );
				}

				if ( DataVersion > 104 )
				{
					parentSlope = info.GetDouble( "parentSlope" );
					// SerializationInfo.GetBoolean throws when the entry is absent. That case is
					// treated as old data and does not reach the outer handler.
					try
					{
						isNewVersion = info.GetBoolean( "isNewVersion" );
					}
					catch
					{
						isNewVersion = false;
					}
				}
			}
			catch ( Exception e )
			{
				// Any other read failure is logged and swallowed, and the fields not yet read keep
				// their defaults.
				Logging.Log( this, e );
			}
		}

		#endregion construction & disposal

		#region property methods

		public override void CopyValuesTo( CyDialogData destination )
		{
			if ( destination == null )
			{
				throw new BaseArgumentNullException( "destination" );
			}
			// Copying onto itself does nothing.
			if ( destination == this )
			{
				return;
			}
			FlatRoofBaseProperties dest = destination as FlatRoofBaseProperties;
			if ( dest == null )
			{
				throw new BaseArgumentException( "Parameter has not type 'FlatSolarPanelProperties'.", "destination" );
			}
			base.CopyValuesTo( dest );
			CopyTo( dest );
		}

		public override void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			// Sets the version before the base class writes its data.
			DataVersion = dataVersion;
			base.GetObjectData( info, context );

			info.AddValue( "moduleName", moduleName );
			info.AddValue( "isNewVersion", isNewVersion );
			info.AddValue( "parentSlope", parentSlope );
		}

		#endregion property methods

		#region private methods

		/// <summary>
		/// Writes the fields of the destination directly, without going through the property
		/// setters.
		/// </summary>
		private void CopyTo( FlatRoofBaseProperties dest )
		{
			dest.moduleName = moduleName;
			dest.isNewVersion = isNewVersion;
			dest.parentSlope = parentSlope;
		}

		#endregion private methods
	}
}
