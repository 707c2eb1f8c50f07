using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// A collection of modifiable properties which are necessary for the <see cref="BRoom">BRoom</see>
	/// space. <br/>
	/// </summary>
	[Serializable]
	[Torvolio.PrilaZo.Attributes.ClassVersion ( 1 )] 
	public class RoomAreaProperties
		: Torvolio.CyCore.BaseProperties,
		Torvolio.CyGUI.Base.ICyDialogPageProvider, Torvolio.CyGUI.Base.ICyDialogDefaultsProvider
	{
		/// <summary>
		/// Specifies the boundary type of the room area.<br/>
		/// </summary>
		public enum BoundaryType
		{
			/// <summary>
			/// The numeric values are persisted through serialization and the stored defaults, so
			/// they must not be renumbered.
			/// </summary>
			TypeA = 0, // effective region
			TypeB = 1, // gross region
			TypeC = 2, // net region
			// the room book's boundaries a, b and c: 021_Torvolio/src/Torvolio/PlugIns/Quantities/Export/StoryInfo.cs sums
			// Enclosed, Shown and Unbounded rooms as SumA, SumB and SumC where its twin
			// 021_Torvolio/src/Brivelin/PlugIns/Quantities/Export/StoryInfo.cs sums boundary A, B and C, and
			// RoomAreaPropertiesPage.cs casts the index of "strRoomBoundaryTypeA", B and C (0, 1, 2) to BoundaryType
			Enclosed = TypeA,
			Shown = TypeB,
			Unbounded = TypeC,
			/// <summary>021_Torvolio/src/Torvolio/PlugIns/Quantities/Export/RoomBookDIN277Report.cs lists the rooms BoundBy, ScaleBy and BoundByAndScaleBy, in that order, as the story's DIN 277 rooms, which the same export's StoryInfo.cs sums as boundary A, B and C (Enclosed, Shown, Unbounded)</summary>
			BoundBy = TypeA,
			ScaleBy = TypeB,
			BoundByAndScaleBy = TypeC
		};
		
		private double _contributionFactor;
		private string _areaTypeEntry;
		private BoundaryType _type;

		/// <summary>
		/// This path is the fallback for new objects, for old serialized data and for missing
		/// defaults.
		/// </summary>
		private const string _defaultAreaTypeEntry = "aecTables\\DIN277-2:T2\\1\\1.1";
		
		///////////////////////////////////////////////////////////////
		// RoomAreaProperties Initialization

		/// <summary>
		/// Initializes a new instance of the <see cref="RoomAreaProperties" />
		/// class with a room intialized as target type.<br/>
		/// </summary>
		public RoomAreaProperties () : base (typeof (BRoom), 0)
		{
			// The class has data version 1, which matches the ClassVersion attribute.
			DataVersion = 1;
			_contributionFactor = 1.0;
			_areaTypeEntry = _defaultAreaTypeEntry;
			_type = BoundaryType.TypeA;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="RoomAreaProperties" />
		/// class with a room intialized as target type.<br/>
		/// </summary>
		public RoomAreaProperties ( RoomAreaProperties source ) : 
			base ( source )
		{
			if ( source == null )
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException ("source");
			}
			// The private overload copies the fields. The null check above runs only after the
			// base constructor has already used the source.
			source.CopyValuesTo ( this );
		}

		///////////////////////////////////////////////////////////////
		// RoomAreaProperties Serialization Interface

		/// <summary>
		/// Initializes a new instance of the <see cref="RoomAreaProperties" />
		/// class with serialized data. Use the deserialization constructor to deserialize the object.<br/>
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// Thrown when info is a null reference nor is it set to the class Object.<br/>
		/// </exception>
		protected RoomAreaProperties ( System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context ) :
			base ( info, context )
		{
			// New class version is introduced to support area type
			if ( DataVersion >= 1 )
			{
				_contributionFactor = info.GetDouble ( "ContributionFactor" );
				_areaTypeEntry = info.GetString ( "AreaTypeEntry" );
				_type = (BoundaryType) info.GetValue ("Bounds", typeof(BoundaryType) ); 
			}
			else
			{
				_contributionFactor = 1.0;
				_areaTypeEntry = _defaultAreaTypeEntry;
				_type = BoundaryType.TypeA;
			}
		}

		/// <summary>
		/// Indicates how many percent of a ceiling belong to the room.<br/>
		/// </summary>
		/// <remarks> 
		/// With default values (1.0, 1.0) the geometrical ceiling area will be charged to the floor.
		/// </remarks>
		public double ContributionFactor
		{
			get
			{
				return _contributionFactor;
			}
			set
			{
				// The value is clamped to the range 0 to 1. For example, 1.5 is stored as 1.0 and
				// -0.2 as 0.0.
				_contributionFactor = value;
				if ( _contributionFactor < 0.0 ) 
				{
					_contributionFactor = 0.0;
				}
				if ( _contributionFactor > 1.0 ) 
				{
					_contributionFactor = 1.0;
				}
			}
		}

		/// <summary>
		/// Represents the room's area type as a path to the AEC table.<br/>
		/// Read: Returns the area type entry used.<br/>
		/// Write: Sets the area type entry.<br/>
		/// </summary>
		public string AreaTypeEntry
		{
			get
			{
				return _areaTypeEntry;
			}
			set
			{
				// No validation is done here. Null or any path is stored as given.
				_areaTypeEntry = value;
			}
		}

		/// <summary>
		/// Indicates the area of the space (effective, gross, net).<br/>
		/// DIN277-2
		/// </summary>
		public BoundaryType Bounds
		{
			get
			{
				return _type;
			}
			set
			{
				_type = value;
			}
		}

		/// <summary>
		/// See <see cref="Torvolio.CyCore.BaseProperties.CopyValuesTo">BaseProperties.CopyValuesTo</see>.<br/>
		/// </summary>
		public override void CopyValuesTo ( CyDialogData destination )
		{
			if ( destination == null )
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException ( "destination" );
			}
			// Copying onto itself is a no-op.
			if ( destination == this )
			{
				return;
			}

			RoomAreaProperties src = destination as RoomAreaProperties;
			if ( src == null )
			{
				throw new Torvolio.PrilaZo.BaseArgumentException ( "Parameter 'destination' is not of type 'RoomAreaProperties'." );
			}

			// Overload resolution selects the private RoomAreaProperties overload, so this does
			// not recurse.
			CopyValuesTo ( src );
		}

		/// <summary>
		/// Adds user interface pages for editing this object's properties.<br/>
		/// </summary>
		public bool AddDialogPages ( Torvolio.CyGUI.Base.CyDialogPageArgs args )
		{
			if ( args == null )
			{
				return false;
			}

			RoomAreaPropertiesPage page = new RoomAreaPropertiesPage (true);
			
			
			page.ListImage = ResourceHelper.LoadBitmap ("imgRoomArea32");
			page.TreeImage = ResourceHelper.LoadBitmap ("imgRoomArea16");
			page.SetDataReference ( this );

			// The page is added under the parent node when one is given, otherwise at the top
			// level of the container.
			if ( args.ParentPageNode != null )
			{
				args.ParentPageNode.PageNodes.Add ( page );
			}
			else
			{
				args.PageContainer.PageNodes.Add ( page );
			}

			return true;
		}


        /// <summary>
		/// See <see cref="Torvolio.CyGUI.Base.ICyDialogDefaultsProvider.ReadDefaults">ICyDialogDefaultsProvider.ReadDefaults</see>.<br/>
		/// </summary>
		public bool ReadDefaults ( Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs )
		{
			Torvolio.PrilaZo.Configuration.CyConfigCategory cat = eventArgs.ConfigCategory;
			if ( cat == null )
			{
				return false;
			}

			Torvolio.PrilaZo.Configuration.CyConfigOption opt = null;

			opt = cat.Options["ContributionFactor"];
			if ( (opt != null ) && (opt.Value != null))
			{
				// The stored value is cast directly and is not clamped here, unlike in the
				// ContributionFactor setter. A value that is not a boxed double throws.
				_contributionFactor = (double) opt.Value;
			}
			else
			{
				_contributionFactor = 1.0;
			}

			opt = cat.Options["AreaTypeEntry"];
			if ( ( opt != null ) && ( opt.Value != null ) )
			{
				_areaTypeEntry = (string) opt.Value;
			}
			else
			{
				_areaTypeEntry = _defaultAreaTypeEntry;
			}

			opt = cat.Options["Bounds"];
			if ((opt != null ) && ( opt.Value != null  ) )
			{
				_type = (BoundaryType) opt.Value;
			}
			else
			{
				_type = BoundaryType.TypeA;
			}
			return true;
		}

		/// <summary>
		/// See <see cref="Torvolio.CyGUI.Base.ICyDialogDefaultsProvider.WriteDefaults">ICyDialogDefaultsProvider.WriteDefaults</see>.<br/>
		/// </summary>
		public bool WriteDefaults (  Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs )
		{
			Torvolio.PrilaZo.Configuration.CyConfigCategory cat = eventArgs.ConfigCategory;
			if ( cat == null )
			{
				return false;
			}

			Torvolio.PrilaZo.Configuration.CyConfigOption opt = null;

			// The second argument is passed so the option is obtained even when it is not stored
			// yet.
			opt = cat.Options["ContributionFactor", true];
			if ( opt != null )
			{
				opt.Value = _contributionFactor;
			}

			opt = cat.Options["AreaTypeEntry",true];
			if ( opt != null )
			{
				opt.Value = _areaTypeEntry;
			}

			opt = cat.Options["Bounds", true];
			if ( opt != null )
			{
				opt.Value = _type;
			}

			// Writing reports success only if the configuration persisted its changes.
			return cat.Configuration.PersistChanges ();
		}

        /// <summary>
		/// See <see cref="System.ICloneable.Clone">ICloneable.Clone</see>
		/// </summary>
		public override object Clone ()
		{
			return new RoomAreaProperties (this);
		}

		/// <summary>
		/// See <see cref="System.Runtime.Serialization.ISerializable.GetObjectData">ISerializable.GetObjectData</see>
		/// </summary>
		public override void GetObjectData ( System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context )
		{
			// Increment the version of this class before it is persisted.
			DataVersion = 1;

			// Base data is written first. The keys must stay identical to those read in the
			// deserialization constructor and to those ReadDefaults uses.
			base.GetObjectData ( info, context );
			info.AddValue ( "ContributionFactor", _contributionFactor );
			info.AddValue ("AreaTypeEntry", _areaTypeEntry );
			info.AddValue ("Bounds", _type );
		}

		private void CopyValuesTo ( RoomAreaProperties dest )
		{
			dest._contributionFactor = _contributionFactor;
			dest._areaTypeEntry = _areaTypeEntry;
			dest._type = _type;
		}

	}
	
}
