using System;
using System.Data;
using System.Runtime.Serialization;

using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Serialization;

using CyBaseArgumentNullException = Torvolio.PrilaZo.BaseArgumentNullException;
using CyClassVersionAttribute = Torvolio.PrilaZo.Attributes.ClassVersionAttribute;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// <see cref="CyDialogData"/> derived object storing the snow load data used in dialog pages.
	/// </summary>
	[Serializable]
	[CyClassVersion(2)]
	public class BaseSnowLoadData : CyDialogData
	{
		#region Public Enumerations

		/// <summary>
		/// Different snow zones (zone number for each zone)
		/// http://de.wikipedia.org/wiki/Schneelast_(Bauwesen)
		/// </summary>
		public enum SnowZone : int
		{
			/// <summary>
			/// Stored as its integer value, so reordering or inserting members changes the zone of
			/// saved data.
			/// </summary>
			I = 0,
			Ia,
			II,
			IIa,
			III
		}

		/// <summary>
		/// Different climes
		/// </summary>
		public enum Clime : int
		{
			Midland = 0,
			Coast
		}

		#endregion

		#region Fields

		private SnowZone _snowLoadZone;
		private double altitude;
		private double _snowLoadDefault;
		private double _snowLoadUser;
		private double _roofPitch;
		private double _snowLoadResult;
		private bool northGermanPlain;

		#endregion

		#region Public Constants

		/// <summary>
		/// The current class version.
		/// </summary>
		private const int ClassVersion = 2;

		#endregion
		#region Construction and Destruction

		/// <summary>
		/// Default constructor.
		/// </summary>
		public BaseSnowLoadData()
		{
			// RoofPitch, SnowLoadResult and NorthGermanPlain keep their zero defaults. The user
			// snow load starts equal to the default one.
			this.altitude = 116.0;
            this._snowLoadDefault = 0.00085;
            this._snowLoadUser = 0.00085;
			this._snowLoadZone = BaseSnowLoadData.SnowZone.II;
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source"></param>
		public BaseSnowLoadData(BaseSnowLoadData source)
		{
			CopyValuesTo(source, this);
		}

		protected BaseSnowLoadData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Any failure while reading is swallowed. Fields read before it keep their values, and
			// the rest stay zero, false or zone I, since the default constructor does not run
			// here.
			try
			{
				this._snowLoadZone = (BaseSnowLoadData.SnowZone)info.GetInt32("SnowLoadZone");
				this.altitude = info.GetDouble("Altitude");
		        this._snowLoadDefault = info.GetDouble("SnowLoadDefault");
				this._roofPitch = info.GetDouble("RoofPitch");
		        this.northGermanPlain = info.GetBoolean("NorthGermanPlain");
		        // SnowLoadUser is only read when the class version reported for this type is above
		        // 1; version 1 data has no such entry.
		        if (PrilaZo.Serialization.Util.GetCurrentClassVersion(GetType().FullName) > 1)
		        {
                    this._snowLoadUser = info.GetDouble("SnowLoadUser");
		        }
			}
			catch
			{
			}
		}

		#endregion
		#region Properties

		/// <summary>
		/// Snow load zone as selected from combo box or by altitude
		/// </summary>
		public SnowZone SnowLoadZone
		{
			set
			{
				this._snowLoadZone = value;
			}
			get
			{
				return this._snowLoadZone;
			}
		}

		/// <summary>
		/// Altitude of building
		/// </summary>
		public double Altitude
		{
			get
			{
				return this.altitude;
			}
			set
			{
				this.altitude = value;
			}
		}

		/// <summary>
		/// Snow load by location two options available:
		/// 1. by snow zone => first empirical checking table from source (e.g. valid for altitudes 0 - 400 meters)
		/// 2. by snow zone and altitude => second empirical checking table from source (e.g. valid for altitudes 200 - 320 meters)
		/// </summary>
		public double SnowLoadDefault
		{
			set
			{
                this._snowLoadDefault = value;
			}
			get
			{
				return this._snowLoadDefault;
			}
		}

        /// <summary>
		/// Snow load by user input
		/// </summary>
		public double SnowLoadUser
		{
			set
			{
                this._snowLoadUser = value;
			}
			get
			{
                return this._snowLoadUser;
			}
		}

		/// <summary>
		/// Roof pitch in degree
		/// </summary>
		public double RoofPitch
		{
			set
			{
				this._roofPitch = value;
			}
			get
			{
				return this._roofPitch;
			}
		}

		/// <summary>
		/// Result snow load
		/// </summary>
		public double SnowLoadResult
		{
			set
			{
				this._snowLoadResult = value;
			}
			get
			{
				return this._snowLoadResult;
			}
		}

		/// <summary>
		/// Properties for north german plain
		/// </summary>
		public bool NorthGermanPlain
		{
			set
			{
				this.northGermanPlain = value;
			}
			get
			{
				return this.northGermanPlain;
			}
		}

		#endregion
		#region Methods

		/// <summary>
		/// Creates a deep copy of this object. Therefore it calls the copy constructor using this object as input parameter
		/// and returns the result.
		/// </summary>
		/// <returns>A new <see cref="BaseSnowLoadData"/> instance which is a deep-copy of this instance.</returns>
		public override object Clone()
		{
			return new BaseSnowLoadData(this);
		}

		/// <summary>
		/// Per default, all members of this class are serialized, you may opt out specific members 
		/// or add additional ones when overriding this method.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// SnowLoadResult is not written, so a deserialized object returns it as zero. Key
			// names must match those read in the serialization constructor.
			base.GetObjectData(info, context);

			info.AddValue("SnowLoadZone", (int)this._snowLoadZone);
			info.AddValue("Altitude", this.altitude);
			info.AddValue("SnowLoadDefault", this._snowLoadDefault);
		    info.AddValue("RoofPitch", this._roofPitch);
            info.AddValue("NorthGermanPlain", this.northGermanPlain);
            info.AddValue("SnowLoadUser", this._snowLoadUser);
		}

		/// <summary>
		/// Copies the properties of this instance into a destination object.
		/// </summary>
		/// <param name="destination">
		/// A <see cref="BaseSnowLoadData"/> object which is the destination of the copy operation.
		/// </param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if( destination == null )
			{
				throw new CyBaseArgumentNullException("destination");
			}

			if( destination == this )
			{
				return;
			}

			// Unlike a null destination, a destination of another type is ignored without an
			// exception.
			BaseSnowLoadData properties = destination as BaseSnowLoadData;
			if( properties == null )
			{
				// No exception, because of a warning thrown by Visual Studio ('base object not called')
				return;
			}

			CopyValuesTo(this, properties);
		}
		
		/// <summary>
		/// Copies the properties of the source object into a destination object.
		/// </summary>
		/// <param name="source">
		/// The source of the copy operation.
		/// </param>
		/// <param name="destination">
		/// The destination of the copy operation.
		/// </param>
		private static void CopyValuesTo(BaseSnowLoadData source, BaseSnowLoadData destination)
		{
			// Copies all seven fields, SnowLoadResult included. A new field has to be added here,
			// in GetObjectData and in the serialization constructor.
			destination._snowLoadZone = source._snowLoadZone;
			destination.altitude = source.altitude;
			destination._snowLoadDefault = source._snowLoadDefault;
			destination._roofPitch = source._roofPitch;
			destination._snowLoadResult = source._snowLoadResult;
			destination.northGermanPlain = source.northGermanPlain;
            destination._snowLoadUser = source._snowLoadUser;
		}

		/// <summary>
		/// Performs the data migration.
		/// </summary>
		internal virtual void MigrateData_2006_07_14(bool toNewerVersion = true)
		{
		}

		#endregion
	}
}
