using System;
using System.Resources;
using System.Runtime.Serialization;
using System.Security;
using System.Security.Permissions;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Serialization;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// Stores common wind load data
	/// </summary>
	[Serializable]
	[ClassVersion(2)]
	public class BaseWindLoadData : CyDialogData
	{
		#region TerrainCategory enum

		/// <summary>
		/// Enumerates the categories of terrain
		/// </summary>
		public enum TerrainCategory
		{
			/// <summary>
			/// Category I
			/// </summary>
			I = 0,

			/// <summary>
			/// Category II
			/// </summary>
			II,

			/// <summary>
			/// Category III
			/// </summary>
			III,

			/// <summary>
			/// Category IV
			/// </summary>
			IV
		}

		#endregion

		#region WindLoadArea enum

		/// <summary>
		/// Enumerates the types of wind load zones
		/// </summary>
		public enum WindZone
		{
			/// <summary>
			/// Wind load zone 1
			/// </summary>
			WZ_1 = 0,

			/// <summary>
			/// Wind load zone 2
			/// </summary>
			WZ_2,

			/// <summary>
			/// Wind load zone 3
			/// </summary>
			WZ_3,

			/// <summary>
			/// Wind load zone 4
			/// </summary>
			WZ_4
		} ;

		#endregion

		#region WindLoadAreaType enum

		/// <summary>
		/// Enumerates the wind load area types
		/// </summary>
		public enum WindLoadAreaType
		{
			/// <summary>
			/// Location inland
			/// </summary>
			Midland = 0,

			/// <summary> <metadata locale="de-DE">Lage im Küstenbereich</metadata> </summary> <remarks>Lage im Küstenbereich</remarks>
			Coast = 1,

			/// <summary> <metadata locale="de-DE">Lage nicht an der Nord- und Ostsee</metadata> </summary> <remarks>Lage nicht an der Nord- und Ostsee für Zone 1-3</remarks>
			CoastNorthAndBalticSee = 2,

			/// <summary> <metadata locale="de-DE">Lage auf den Nordsee-Inseln</metadata> </summary> <remarks>Lage auf den Nordsee-Inseln</remarks>
			NorthSeaIslands = 3
		}

		#endregion

		#region Fields

		/// <summary>
		/// Serializer version number
		/// </summary>
		private const int _CurrentSerializationVersion = 2;

		/// <summary>
		/// Wind load zone
		/// </summary>
		private WindZone _windLoadZone;

		/// <summary>
		/// Uses to store the loadCategory how often has been calculated
		/// </summary>
		private int _windLoadCategories;

		/// <summary>
		/// Hight of the building
		/// </summary>
		protected double buildingHeight;

		/// <summary>
		/// Stores the result of the wind load calculation
		/// </summary>
		protected double windLoadResult;

		/// <summary>
		/// Location of the building
		/// </summary>
		private WindLoadAreaType _windDependendArea;

		#endregion

		#region Constructors / Destructor

		/// <summary>
		/// Standard constructor
		/// </summary>
		public BaseWindLoadData()
		{
			_windLoadZone = WindZone.WZ_1;
			windLoadResult = 0.0005;
			buildingHeight = 10;
			// The default result is set here, while the serialization constructor leaves it at
			// zero, as it is never stored.
			_windLoadCategories = 2;
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="source">Copy source</param>
		public BaseWindLoadData(BaseWindLoadData source)
		{
			copy(source, this);
		}

		/// <summary>
		/// Serializaion constructor
		/// </summary>
		/// <param name="info">Serialization info</param>
		/// <param name="context">Streaming context</param>
		protected BaseWindLoadData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// A missing key keeps the default value of its field.
			_windLoadZone = WindZone.WZ_1;
			_windLoadCategories = 2;
			buildingHeight = 10;
			foreach (SerializationEntry entry in info)
			{
				switch (entry.Name)
				{
					// The zone is read as an enum value here but the snow data stores it as int; the
					// key type must match GetObjectData.
					case "WindLoadZone":
						_windLoadZone = (WindZone) info.GetValue("WindLoadZone", typeof (WindZone));
						break;
					case "WindLoadCategories":
						_windLoadCategories = info.GetInt32("WindLoadCategories");
						break;
					case "BuildingHeight":
						buildingHeight = info.GetDouble("BuildingHeight");
						break;
				}
			}
		}

		#endregion

		#region ICloneable Members

		/// <summary>
		/// Overrides <c>Clone</c> of <see cref="CyDialogData"/>
		/// </summary>
		/// <returns>Cloned instance</returns>
		public override object Clone()
		{
			// Clone always creates a BaseWindLoadData, so a derived class must override it to keep
			// its own type.
			return new BaseWindLoadData(this);
		}

		#endregion

		#region CyDialogData Overrides

		/// <summary>
		/// Overrides <c>CopyValuesTo</c> of <see cref="CyDialogData"/>
		/// </summary>
		/// <param name="destination">Copy target</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null) throw new BaseArgumentNullException(nameof(destination));

			if (destination == this)
				return;

			var baseWindLoadData = destination as BaseWindLoadData;
			if (baseWindLoadData == null)
				return;

			copy(this, baseWindLoadData);
		}

		/// <summary>
		/// Overrides <c>GetObjectData</c> of <see cref="CyDialogData"/>
		/// </summary>
		/// <param name="info">Serialization info</param>
		/// <param name="context">Streaming context</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("WindLoadZone", _windLoadZone);
			info.AddValue("WindLoadCategories", _windLoadCategories);
			// WindLoadResult and WindDependendArea are not serialized, so after loading they are
			// zero and Midland.
			info.AddValue("BuildingHeight", buildingHeight);
		}

		#endregion

		#region Methods

		/// <summary>
		/// Copies all properties from <paramref name="source"/> to <paramref name="destination"/>
		/// </summary>
		/// <param name="source">Copy source</param>
		/// <param name="destination">Copy target</param>
		private static void copy(BaseWindLoadData source, BaseWindLoadData destination)
		{
			// Values are taken through the properties, so an override of those properties in the
			// source type decides what is copied.
			destination._windLoadZone = source.WindLoadZone;
			destination._windLoadCategories = source.WindLoadCategories;
			destination.buildingHeight = source.BuildingHeight;
			destination.windLoadResult = source.WindLoadResult;
			destination._windDependendArea = source.WindDependendArea;
		}

		#endregion

		#region Properties

		/// <summary> <metadata locale="de-DE">Windlastzone</metadata> </summary> <remarks>Windlastzone</remarks>
		public WindZone WindLoadZone
		{
			get => _windLoadZone;
			set => _windLoadZone = value;
		}

		/// <summary>
		/// Gets or sets the number of wind load calculations
		/// </summary>
		public int WindLoadCategories
		{
			get => _windLoadCategories;
			set => _windLoadCategories = value;
		}

		/// <summary> <metadata locale="de-DE">Höhe</metadata> </summary> <remarks>Höhe</remarks>
		public double BuildingHeight
		{
			get => buildingHeight;
			set => buildingHeight = value;
		}

		/// <summary> <metadata locale="de-DE">Ergebnis</metadata> </summary> <remarks>Ergebnis</remarks>
		public double WindLoadResult
		{
			get => windLoadResult;
			set => windLoadResult = value;
		}

		/// <summary>
		/// Lage windabhängiges Gebiet
		/// </summary>
		public WindLoadAreaType WindDependendArea
		{
			get => _windDependendArea;
			set => _windDependendArea = value;
		}

		#endregion

		/// <summary>
		/// Executes the windload calculations
		/// </summary>
		/// <returns>True if the calculation was executed; the base implementation returns false</returns>
		public virtual bool CalculateWindLoad()
		{
			// Derived classes must override this to compute anything; the base class never changes
			// the result.
			return false;
		}
	}
}
