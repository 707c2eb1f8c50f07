using System;
using System.Resources;
using System.Runtime.Serialization;
using System.Security;
using System.Security.Permissions;
using Brivelin.CyAEC.Properties;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.Serialization;

namespace Brivelin.CyAEC
{
	/// <summary>
	/// Stores common snow load data
	/// </summary>
	[Serializable]
	[ClassVersion(2)]
	public class BaseSnowLoadData : CyDialogData
	{
		#region Clime enum

		/// <summary>
		/// Enumerates the types of building location
		/// </summary>
		public enum Clime
		{
			/// <summary>
			/// Building is located inland
			/// </summary>
			Midland = 0,

			/// <summary>
			/// Building is located at the coast
			/// </summary>
			Coast = 1
		}

		#endregion

		#region SnowLoadZone enum

		/// <summary>
		/// Enumerates the types of snow load zones
		/// </summary>
		public enum SnowZone
		{
			/// <summary>
			/// Snow load zone 1
			/// </summary>
			I = 0,

			/// <summary>
			/// Snow load zone 1a
			/// </summary>
			Ia,

			/// <summary>
			/// Snow load zone 2
			/// </summary>
			II,

			/// <summary>
			/// Snow load zone 2a
			/// </summary>
			IIa,

			/// <summary>
			/// Snow load zone 3
			/// </summary>
			III
		}

		#endregion

		#region Fields

		/// <summary>
		/// Serializer version number
		/// </summary>
		private const int _CurrentSerializationVersion = 2;

		/// <summary>
		/// Snow load group area
		/// </summary>
		private SnowZone _snowLoadZone;

		/// <summary>
		/// Altitude of the building [m]
		/// </summary>
		private double _altitude;

		/// <summary>
		/// The default load in kN/m2
		/// </summary>
		private double _snowLoadDefault;

		/// <summary>
		///  The user defined load in kN/m2
		/// </summary>
		private double _snowLoadUser;

		/// <summary>
		/// Pitch of the roof
		/// </summary>
		private double _roofPitch;

		/// <summary>
		/// Stores the result of the snow load calculation
		/// </summary>
		private double _snowLoadResult;

		/// <summary>
		/// Location of the building
		/// </summary>
		private bool _northGermanPlain;

		#endregion

		#region Constructors / Destructor

		/// <summary>
		/// Standard constructor
		/// </summary>
		public BaseSnowLoadData()
		{
			// Until changed, the default and the user load share one value, so the user value
			// starts out matching the default.
			_altitude = 116.0;
			_snowLoadDefault = 0.00085;
			_snowLoadUser = 0.00085;
			_snowLoadZone = SnowZone.II;
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="source">Copy source</param>
		public BaseSnowLoadData(BaseSnowLoadData source)
		{
			// The copy constructor does not call the base copy, so only the fields listed in copy
			// are taken over from the source.
			copy(source, this);
		}

		/// <summary>
		/// Serializaion constructor
		/// </summary>
		/// <param name="info">Serialization info</param>
		/// <param name="context">Streaming context</param>
		protected BaseSnowLoadData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// If any key is missing, the catch swallows the error and every field after the
			// failing read keeps its default value (zero or false), not the value set by the
			// standard constructor.
			try
			{
				// The zone is stored as an int, so reordering or renumbering the SnowZone members
				// changes the meaning of saved data.
				_snowLoadZone = (SnowZone) info.GetInt32("SnowLoadZone");
				_altitude = info.GetDouble("Altitude");
				_snowLoadDefault = info.GetDouble("SnowLoadDefault");
				_roofPitch = info.GetDouble("RoofPitch");
				_northGermanPlain = info.GetBoolean("NorthGermanPlain");
				// SnowLoadUser is only read when the class version is above 1, since only the
				// later layout writes that key.
				if (Brivelin.PrilaZo.Serialization.Util.GetCurrentClassVersion(GetType().FullName) > 1)
				{
					_snowLoadUser = info.GetDouble("SnowLoadUser");
				}
			}
			catch { }
		}

		#endregion

		#region Properties

		/// <summary> <metadata locale="de-DE">Schneelastzone</metadata> </summary> <remarks>Schneelastzone</remarks>
		public SnowZone SnowLoadZone
		{
			get => _snowLoadZone;
			set => _snowLoadZone = value;
		}


		/// <summary> <metadata locale="de-DE">Höhe</metadata> </summary> <remarks>Höhe</remarks>
		public double Altitude
		{
			get => _altitude;
			set => _altitude = value;
		}


		/// <summary> <metadata locale="de-DE">Vorgabewert</metadata> </summary> <remarks>Vorgabewert</remarks>
		public double SnowLoadDefault
		{
			get => _snowLoadDefault;
			set => _snowLoadDefault = value;
		}

		/// <summary> <metadata locale="de-DE">Benutzerdefinierter Wert</metadata> </summary> <remarks>Benutzerdefinierter Wert</remarks>
		public double SnowLoadUser
		{
			get => _snowLoadUser;
			set => _snowLoadUser = value;
		}


		/// <summary> <metadata locale="de-DE">Dachneigung</metadata> </summary> <remarks>Dachneigung</remarks>
		public double RoofPitch
		{
			get => _roofPitch;
			set => _roofPitch = value;
		}

		/// <summary> <metadata locale="de-DE">Ergebnis</metadata> </summary> <remarks>Ergebnis</remarks>
		public double SnowLoadResult
		{
			get => _snowLoadResult;
			set => _snowLoadResult = value;
		}


		/// <summary>
		/// Norddeutschland oder Mitteldeutschland
		/// </summary>
		public bool NorthGermanPlain
		{
			get => _northGermanPlain;
			set => _northGermanPlain = value;
		}

		#endregion

		#region ICloneable Members

		/// <summary>
		/// Method to create a copy of this instance
		/// </summary>
		/// <returns>Cloned instance</returns>
		public override object Clone()
		{
			// Clone always creates a BaseSnowLoadData, so a derived class must override it to keep
			// its own type.
			return new BaseSnowLoadData(this);
		}

		#endregion

		#region CyDialogData Overrides

		/// <summary>
		/// Overrides <c>GetObjectData</c> of <see cref="CyDialogData"/>
		/// </summary>
		/// <param name="info">Serialization info</param>
		/// <param name="context">Streaming context</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			// Key names and the int cast must match the serialization constructor exactly, or the
			// values are silently lost on load.
			info.AddValue("SnowLoadZone", (int) _snowLoadZone);
			info.AddValue("Altitude", _altitude);
			info.AddValue("SnowLoadDefault", _snowLoadDefault);
			info.AddValue("RoofPitch", _roofPitch);
			info.AddValue("NorthGermanPlain", _northGermanPlain);
			// SnowLoadResult is never serialized, so after loading it is zero until it is set
			// again.
			info.AddValue("SnowLoadUser", _snowLoadUser);
		}

		/// <summary>
		/// Overrides <c>CopyValuesTo</c> of <see cref="CyDialogData"/>
		/// </summary>
		/// <param name="destination">Copy target</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null) throw new BaseArgumentNullException(nameof(destination));

			// Copying onto itself is skipped, so the call has no effect.
			if (destination == this)
				return;

			// A destination of another data type is ignored silently instead of raising an error.
			if (!(destination is BaseSnowLoadData bSnowLoadData))
				return;

			copy(this, bSnowLoadData);
		}

		#endregion

		#region Methods

		/// <summary>
		/// Copies all properties from <paramref name="source"/> to <paramref name="destination"/>
		/// </summary>
		/// <param name="source">Copy source</param>
		/// <param name="destination">Copy target</param>
		private static void copy(BaseSnowLoadData source, BaseSnowLoadData destination)
		{
			// Every field must be listed here; a field added to the class but left out is lost by
			// Clone, the copy constructor and CopyValuesTo.
			destination._snowLoadZone = source._snowLoadZone;
			destination._altitude = source._altitude;
			destination._snowLoadDefault = source._snowLoadDefault;
			destination._roofPitch = source._roofPitch;
			destination._snowLoadResult = source._snowLoadResult;
			destination._northGermanPlain = source._northGermanPlain;
			destination._snowLoadUser = source._snowLoadUser;
		}

		/// <summary>
		/// Hook for derived classes to update their resources; does nothing here
		/// </summary>
		/// <param name="refresh">Refresh flag</param>
		internal virtual void UpdateResourceManager(bool refresh = true)
		{
		}

		#endregion
	}
}
