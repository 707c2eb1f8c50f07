using System;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using System.Runtime.Serialization;
using NineRays.Obfuscator;

namespace Torvolio.CaltaRa.Materials
{
	#region AECMaterialData Class

	/// <summary>
	/// Represents the data of a <see cref="AECMaterial"/>
	/// </summary>
	[Serializable]
	[NotObfuscateAttribute()]
	class AECMaterialData : CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region Fields

		/// <summary>
		/// The fields below are written to and read from four places: serialization, the config
		/// category, the defaults and CopyValuesTo. A new field must be added to all four, and to
		/// Equals and GetHashCode.
		/// </summary>
		private string _name;
		private string _token;

		private double _rawDensity;
		private double _weightDensity;

		private double _thermalConductivity;
		private double _specificThermalCapacity;

		private double _diffusionResistanzMin;
		private double _diffusionResistanzMax;

		private double _compressiveStrength;
		private double _tensileStrength;
		private double _yieldPoint;

		private double _elasticModulus;
		private double _shearModulus;
		private double _poissonRatio;

		private double _temperatureStrainRatio;

		#endregion

		#region Constants

		/// <summary>
		/// This token is used when only a name is given.
		/// </summary>
		public const string EmptyToken = "-";

		#endregion

		#region Constructor

		/// <summary>
		/// Initializes a new instance of the <see cref="AECMaterialData"/> class.
		/// </summary>
		/// <param name="name">The name of the <see cref="AECMaterial"/>.</param>
		public AECMaterialData(string name) : this(name, AECMaterialData.EmptyToken)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AECMaterialData"/> class.
		/// </summary>
		/// <param name="name">The name of the <see cref="AECMaterial"/>.</param>
		/// <param name="token">The token of the <see cref="AECMaterial"/>.</param>
		public AECMaterialData(string name, string token)
		{
			this._name	= name;
			this._token	= token;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AECMaterialData"/> class from an existing instance.
		/// </summary>
		/// <param name="source">The existing <see cref="AECMaterialData"/>.</param>
		public AECMaterialData(AECMaterialData source) : base(source)
		{
			// Only this class's fields are copied here. The base constructor copies the base
			// state.
			CopyValuesFrom(source);
		}

        /// <summary>
        /// Initializes a new instance of the <see cref="AECMaterialData"/> class from serialized data.
        /// </summary>
        /// <param name="info">The <see cref="SerializationInfo"/>.</param>
        /// <param name="context">The <see cref="StreamingContext"/>.</param>
        public AECMaterialData(SerializationInfo info, StreamingContext context)
		{
			// The keys must match the ones in GetObjectData exactly. A missing key throws from
			// GetValue. Unlike GetObjectData, this constructor does not call a base serialization
			// constructor.
			this._name						= (string)	info.GetValue("Name",						typeof(string));	//$NON-NLS-1$
			this._token						= (string)	info.GetValue("Token",						typeof(string));	//$NON-NLS-1$

			this._rawDensity				= (double)	info.GetValue("RawDensity",					typeof(double));	//$NON-NLS-1$
			this._weightDensity				= (double)	info.GetValue("WeightDensity",				typeof(double));	//$NON-NLS-1$

			this._thermalConductivity		= (double)	info.GetValue("ThermalConductivity",		typeof(double));	//$NON-NLS-1$
			this._specificThermalCapacity	= (double)	info.GetValue("SpecificThermalCapacity",	typeof(double));	//$NON-NLS-1$

			this._diffusionResistanzMin		= (double)	info.GetValue("DiffusionResistanceMin",		typeof(double));	//$NON-NLS-1$
			this._diffusionResistanzMax		= (double)	info.GetValue("DiffusionResistanceMax",		typeof(double));	//$NON-NLS-1$
			
			this._compressiveStrength		= (double)	info.GetValue("CompressiveStrength",		typeof(double));	//$NON-NLS-1$
			this._tensileStrength			= (double)	info.GetValue("TensileStrength",			typeof(double));	//$NON-NLS-1$
			this._yieldPoint				= (double)	info.GetValue("YieldPoint",					typeof(double));	//$NON-NLS-1$

			this._elasticModulus			= (double)	info.GetValue("ElasticModulus",				typeof(double));	//$NON-NLS-1$
			// This key is lowercase, unlike the config keys. It matches GetObjectData and must be
			// kept the same there, or data already saved will not load.
			this._shearModulus				= (double)	info.GetValue("shearModulus",				typeof(double));	//$NON-NLS-1$
			this._poissonRatio				= (double)	info.GetValue("PoissonRatio",				typeof(double));	//$NON-NLS-1$
			this._temperatureStrainRatio	= (double)	info.GetValue("TemperatureStrainRatio",		typeof(double));	//$NON-NLS-1$
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the the name of the <see cref="AECMaterial"/>.
		/// </summary>
		internal string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		/// <summary>
		/// Gets or sets the the token of the <see cref="AECMaterial"/>.
		/// </summary>
		internal string Token
		{
			get { return _token; }
			set { _token = value; }
		}

		/// <summary>
		/// Gets or sets the raw density of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double RawDensity
		{
			get { return _rawDensity; }
			set { _rawDensity = value; }
		}

		/// <summary>
		/// Gets or sets the weight density of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double WeightDensity
		{
			get { return _weightDensity; }
			set { _weightDensity = value; }
		}

		/// <summary>
		/// Gets or sets the thermal conductivity of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double ThermalConductivity
		{
			get { return _thermalConductivity; }
			set { _thermalConductivity = value; }
		}

		/// <summary>
		/// Gets or sets the specific thermal capacity of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double SpecificThermalCapacity
		{
			get { return _specificThermalCapacity; }
			set { _specificThermalCapacity = value; }
		}

		/// <summary>
		/// Gets or sets the minimum air change value for the diffusion resistance of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double DiffusionResistanceMin
		{
			get { return _diffusionResistanzMin; }
			set { _diffusionResistanzMin = value; }
		}

		/// <summary>
		/// Gets or sets the maximum air change value for the diffusion resistance of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double DiffusionResistanceMax
		{
			get { return _diffusionResistanzMax; }
			set { _diffusionResistanzMax = value; }
		}

		/// <summary>
		/// Gets or sets the compressive strength of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double CompressiveStrength
		{
			get { return _compressiveStrength; }
			set { _compressiveStrength = value; }
		}

		/// <summary>
		/// Gets or sets the tensile strength of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double TensileStrength
		{
			get { return _tensileStrength; }
			set { _tensileStrength = value; }
		}

		/// <summary>
		/// Gets or sets the yield point of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double YieldPoint
		{
			get { return _yieldPoint; }
			set { _yieldPoint = value; }
		}

		/// <summary>
		/// Gets or sets the elastic modulus of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double ElasticModulus
		{
			get { return _elasticModulus; }
			set { _elasticModulus = value; }
		}

		/// <summary>
		/// Gets or sets the shear modulus of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double ShearModulus
		{
			get { return _shearModulus; }
			set { _shearModulus = value; }
		}

		/// <summary>
		/// Gets or sets the poisson ratio of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double PoissonRatio
		{
			get { return _poissonRatio; }
			set { _poissonRatio = value; }
		}

		/// <summary>
		/// Gets or sets the temperature strain ratio of the <see cref="AECMaterial"/>.
		/// </summary>
		internal double TemperatureStrainRatio
		{
			get { return _temperatureStrainRatio; }
			set { _temperatureStrainRatio = value; }
		}

		#endregion

		#region CyDialogData Members

		/// <summary>
		/// Reads all data via the specified <see cref="CyConfigCategory"/>.
		/// </summary>
		/// <param name="configCategory">The category to read the data from.</param>
		/// <returns>True if the reading was successful, otherwise false.</returns>
		public bool ReadFromConfig(CyConfigCategory configCategory)
		{
			// An empty category returns false and leaves every field unchanged.
			if((configCategory == null) || (configCategory.Options.Count < 1))
			{
				return false;
			}

			CyConfigOption option	= null;
			bool retValue			= true;

			// The name comes from the category's item name, not from an option. WriteToConfig
			// stores it in the same place.
			this._name	= configCategory.ItemName;

			option = configCategory.Options["Token"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				// Values are cast directly, so an option stored with another type throws instead
				// of being skipped.
				this._token = (string)option.Value;
			}
			else
			{
				// A missing option keeps the current value and marks the result as false. The
				// reading continues, so the other fields are still loaded.
				retValue = false;
			}

			option = configCategory.Options["RawDensity"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._rawDensity = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["WeightDensity"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._weightDensity = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["ThermalConductivity"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._thermalConductivity = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["SpecificThermalCapacity"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._specificThermalCapacity = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["DiffusionResistanceMin"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._diffusionResistanzMin = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["DiffusionResistanceMax"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._diffusionResistanzMax = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["CompressiveStrength"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._compressiveStrength = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["TensileStrength"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._tensileStrength = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["YieldPoint"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._yieldPoint = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["ElasticModulus"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._elasticModulus = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["ShearModulus"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._shearModulus = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["PoissonRatio"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._poissonRatio = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["TemperatureStrainRatio"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._temperatureStrainRatio = (double)option.Value;
			}
			else
			{
				retValue = false;
			}

			return retValue;
		}

		/// <summary>
		/// Writes all data using the specified <see cref="CyConfigCategory"/>.
		/// </summary>
		/// <param name="configCategory">The category to write the data to.</param>
		/// <returns>True if the writing was successful, otherwise false.</returns>
		public bool WriteToConfig(CyConfigCategory configCategory)
		{
			if(configCategory == null)
			{
				return false;
			}

			CyConfigOption option	= null;
			bool retValue			= true;

			// The name goes to the item name, to match ReadFromConfig.
			configCategory.ItemName = this._name;

			// The true argument is assumed to create the option if it is absent, so a null result
			// is counted as a failure.
			option = configCategory.Options["Token", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._token;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["RawDensity", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._rawDensity;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["WeightDensity", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._weightDensity;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["ThermalConductivity", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._thermalConductivity;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["SpecificThermalCapacity", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._specificThermalCapacity;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["DiffusionResistanceMin", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._diffusionResistanzMin;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["DiffusionResistanceMax", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._diffusionResistanzMax;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["CompressiveStrength", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._compressiveStrength;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["TensileStrength", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._tensileStrength;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["YieldPoint", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._yieldPoint;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["ElasticModulus", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._elasticModulus;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["ShearModulus", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._shearModulus;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["PoissonRatio", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._poissonRatio;
			}
			else
			{
				retValue = false;
			}

			option = configCategory.Options["TemperatureStrainRatio", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._temperatureStrainRatio;
			}
			else
			{
				retValue = false;
			}

			// Nothing is persisted here. Compare WriteDefaults, which calls PersistChanges.
			return retValue;
		}

		/// <summary>
		/// Copies the values from this instance to the specified destination instance.
		/// </summary>
		/// <param name="destination">The destination instance.</param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if(destination == null)
			{
				throw new BaseArgumentNullException("destination"); //$NON-NLS-1$
			}

			// Copying onto itself returns early, because there is nothing to copy.
			if(destination == this)
			{
				return;
			}

			AECMaterialData destPlatte = destination as AECMaterialData;
			
			// The <see cref="AECMaterialData"/> may only be copied into an instance of the same type.

			if(destPlatte == null)
			{
				// A destination of another type is ignored without an error.
				return;
			}

			destPlatte._name						= this._name;
			destPlatte._token						= this._token;

			destPlatte._rawDensity					= this._rawDensity;
			destPlatte._weightDensity				= this._weightDensity;

			destPlatte._thermalConductivity		    = this._thermalConductivity;
			destPlatte._specificThermalCapacity	    = this._specificThermalCapacity;

			destPlatte._diffusionResistanzMin		= this._diffusionResistanzMin;
			destPlatte._diffusionResistanzMax		= this._diffusionResistanzMax;

			destPlatte._compressiveStrength		    = this._compressiveStrength;
			destPlatte._tensileStrength			    = this._tensileStrength;
			destPlatte._yieldPoint					= this._yieldPoint;

			destPlatte._elasticModulus			    = this._elasticModulus;
			destPlatte._shearModulus				= this._shearModulus;
			destPlatte._poissonRatio				= this._poissonRatio;

			destPlatte._temperatureStrainRatio		= this._temperatureStrainRatio;
		}

		#endregion

		#region ICyDialogPageProvider Members

		/// <summary>
		/// Adds the <see cref="CyDialogPage"/>s to the specified <see cref="CyDialogPageCollection"/>
		/// </summary>
		/// <param name="args">The <see cref="CyDialogPageArgs"/> arguments containing the above mentioned <see cref="CyDialogPageCollection"/>.</param>
		/// <returns>True if addition was successful, otherwise false.</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if(args == null)
			{
				return false;
			}

			// Add materials editor page.

			AECMaterialDataPage matDataPage = new AECMaterialDataPage(true);
			// The page edits this instance through the reference, not a copy.
			matDataPage.SetDataReference(this);

			matDataPage.ListImage = ResourceHelper.LoadBitmap("imgAECMaterialData"); //$NON-NLS-1$
			matDataPage.TreeImage = null;

			// Without a parent node the page goes to the top level of the container.
			if(args.ParentPageNode != null)
			{
				args.ParentPageNode.PageNodes.Add(matDataPage);
			}
			else
			{
				args.PageContainer.PageNodes.Add(matDataPage);
			}

			return true;
		}

		#endregion

		#region ICyDialogDefaultsProvider Members

		/// <summary>
		/// Read defaults from the users configuration
		/// </summary>
		/// <param name="eventArgs">The arguments used to manage the reading.</param>
		/// <returns>True if reading was successfull; otherwise, false.</returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// eventArgs is not checked for null, so a null argument throws.
			CyConfigCategory category = eventArgs.ConfigCategory;
			if(category == null)
			{
				return false;
			}

			// Unlike ReadFromConfig, the name is read from a "Name" option here, not from the item
			// name.
			CyConfigOption option = category.Options["Name"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._name = (string)option.Value;
			}
			else
			{
				// Missing defaults reset the field to empty or 0.0 rather than keeping the current
				// value, and the method still returns true.
				this._name = String.Empty;
			}

			option = category.Options["Token"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._token = (string)option.Value;
			}
			else
			{
				// An empty token is used here, not EmptyToken.
				this._token = String.Empty;
			}

			option = category.Options["RawDensity"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._rawDensity = (double)option.Value;
			}
			else
			{
				this._rawDensity = 0.0;
			}

			option = category.Options["WeightDensity"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._weightDensity = (double)option.Value;
			}
			else
			{
				this._weightDensity = 0.0;
			}

			option = category.Options["ThermalConductivity"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._thermalConductivity = (double)option.Value;
			}
			else
			{
				this._thermalConductivity = 0.0;
			}

			option = category.Options["SpecificThermalCapacity"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._specificThermalCapacity = (double)option.Value;
			}
			else
			{
				this._specificThermalCapacity = 0.0;
			}

			option = category.Options["DiffusionResistanceMin"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._diffusionResistanzMin = (double)option.Value;
			}
			else
			{
				this._diffusionResistanzMin = 0.0;
			}

			option = category.Options["DiffusionResistanceMax"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._diffusionResistanzMax = (double)option.Value;
			}
			else
			{
				this._diffusionResistanzMax = 0.0;
			}

			option = category.Options["CompressiveStrength"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._compressiveStrength = (double)option.Value;
			}
			else
			{
				this._compressiveStrength = 0.0;
			}

			option = category.Options["TensileStrength"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._tensileStrength = (double)option.Value;
			}
			else
			{
				this._tensileStrength = 0.0;
			}

			option = category.Options["YieldPoint"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._yieldPoint = (double)option.Value;
			}
			else
			{
				this._yieldPoint = 0.0;
			}

			option = category.Options["ElasticModulus"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._elasticModulus = (double)option.Value;
			}
			else
			{
				this._elasticModulus = 0.0;
			}

			option = category.Options["ShearModulus"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._shearModulus = (double)option.Value;
			}
			else
			{
				this._shearModulus = 0.0;
			}

			option = category.Options["PoissonRatio"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._poissonRatio = (double)option.Value;
			}
			else
			{
				this._poissonRatio = 0.0;
			}

			option = category.Options["TemperatureStrainRatio"]; //$NON-NLS-1$
			if((option != null) && (option.Value != null))
			{
				this._temperatureStrainRatio = (double)option.Value;
			}
			else
			{
				this._temperatureStrainRatio = 0.0;
			}

			return true;
		}

		/// <summary>
		/// Writes defaults to the users configuration
		/// </summary>
		/// <param name="eventArgs">The arguments used to manage the writing.</param>
		/// <returns>True if writing was successfull; otherwise, false.</returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if(category == null)
			{
				return false;
			}

			// A missing option is skipped without changing the result. Only PersistChanges decides
			// the return value.
			CyConfigOption option = category.Options["Name", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._name;
			}

			option = category.Options["Token", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._token;
			}

			option = category.Options["RawDensity", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._rawDensity;
			}

			option = category.Options["WeightDensity", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._weightDensity;
			}

			option = category.Options["ThermalConductivity", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._thermalConductivity;
			}

			option = category.Options["SpecificThermalCapacity", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._specificThermalCapacity;
			}

			option = category.Options["DiffusionResistanceMin", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._diffusionResistanzMin;
			}

			option = category.Options["DiffusionResistanceMax", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._diffusionResistanzMax;
			}

			option = category.Options["CompressiveStrength", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._compressiveStrength;
			}

			option = category.Options["TensileStrength", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._tensileStrength;
			}

			option = category.Options["YieldPoint", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._yieldPoint;
			}

			option = category.Options["ElasticModulus", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._elasticModulus;
			}

			option = category.Options["ShearModulus", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._shearModulus;
			}

			option = category.Options["PoissonRatio", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._poissonRatio;
			}

			option = category.Options["TemperatureStrainRatio", true]; //$NON-NLS-1$
			if(option != null)
			{
				option.Value = this._temperatureStrainRatio;
			}

			// The changes are saved to the configuration store immediately.
			return category.Configuration.PersistChanges();
		}

		#endregion

		#region ICyDataProvider Members

		/// <summary>
		/// <see cref="ISerializable"/>
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The base data is written first. The key names below are shared with the
			// serialization constructor.
			base.GetObjectData(info, context);

			info.AddValue("Name",							this._name);							//$NON-NLS-1$
			info.AddValue("Token",							this._token);							//$NON-NLS-1$

			info.AddValue("RawDensity",						this._rawDensity);						//$NON-NLS-1$
			info.AddValue("WeightDensity",					this._weightDensity);					//$NON-NLS-1$

			info.AddValue("ThermalConductivity",			this._thermalConductivity);				//$NON-NLS-1$
			info.AddValue("SpecificThermalCapacity",		this._specificThermalCapacity);			//$NON-NLS-1$

			info.AddValue("DiffusionResistanceMin",			this._diffusionResistanzMin);			//$NON-NLS-1$
			info.AddValue("DiffusionResistanceMax",			this._diffusionResistanzMax);			//$NON-NLS-1$

			info.AddValue("CompressiveStrength",			this._compressiveStrength);				//$NON-NLS-1$
			info.AddValue("TensileStrength",				this._tensileStrength);					//$NON-NLS-1$
			info.AddValue("YieldPoint",						this._yieldPoint);						//$NON-NLS-1$

			info.AddValue("ElasticModulus",					this._elasticModulus);					//$NON-NLS-1$
			// This lowercase key must stay the same as the one in the serialization constructor.
			info.AddValue("shearModulus",					this._shearModulus);					//$NON-NLS-1$
			info.AddValue("PoissonRatio",					this._poissonRatio);					//$NON-NLS-1$

			info.AddValue("TemperatureStrainRatio",			this._temperatureStrainRatio);			//$NON-NLS-1$
		}

		#endregion

		#region Method Overrides

		/// <summary>
		/// Supports cloning, which creates a new instance of a class with the same value as an existing instance.
		/// </summary>
		/// <returns>The cloned object.</returns>
		public override object Clone()
		{
			// Cloning goes through the copy constructor, which copies the base data and then calls
			// CopyValuesFrom.
			return new AECMaterialData(this);
		}

		#endregion

		#region Operators

		/// <summary>
		/// Tests two <see cref="AECMaterialData"/> for equalness.
		/// </summary>
		/// <param name="mat1">A <see cref="AECMaterialData"/> to test for.</param>
		/// <param name="mat2">The other <see cref="AECMaterialData"/> the first one is to be tested with.</param>
		/// <returns>True if both are equal; otherwise, false.</returns>
		public static bool operator ==(AECMaterialData mat1, AECMaterialData mat2)
		{
			if(object.ReferenceEquals(mat1, mat2))
			{
				return true;
			}

			// The casts to object avoid calling this operator again.
			if(((object)mat1 == null) || ((object)mat2 == null))
			{
				return false;
			}

			return mat1.Equals(mat2);
		}

		/// <summary>
		/// Tests two <see cref="AECMaterialData"/> for inequalness.
		/// </summary>
		/// <param name="mat1">A <see cref="AECMaterialData"/> to test for.</param>
		/// <param name="mat2">The other <see cref="AECMaterialData"/> the first one is to be tested with.</param>
		/// <returns>True if both are not equal; otherwise, false.</returns>
		public static bool operator !=(AECMaterialData mat1, AECMaterialData mat2)
		{
			return !(mat1 == mat2);
		}

		#endregion

		#region Object Overrides

		/// <summary>
		/// Determines whether the specified Object is equal to the this instance.
		/// </summary>
		/// <param name="obj">The object that is be compared with this instance</param>
		/// <returns>true if the specified Object is a <see cref="AECMaterialData"/> object to be equal with this instance.</returns>
		public override bool Equals(object obj)
		{
			if(obj == null)
			{
				return false;
			}

			AECMaterialData other = obj as AECMaterialData;
			// Strings are compared exactly, including case. Doubles are compared with
			// Util.NearEqual, not exact equality.
			return (other != null) &&
                (String.Compare(other._name, this._name) == 0) &&
				(String.Compare(other._token, this._token) == 0) &&

                (Util.NearEqual(other._rawDensity, this._rawDensity)) &&
				(Util.NearEqual(other._weightDensity, this._weightDensity)) &&

				(Util.NearEqual(other._thermalConductivity, this._thermalConductivity)) &&
				(Util.NearEqual(other._specificThermalCapacity, this._specificThermalCapacity)) &&

				(Util.NearEqual(other._diffusionResistanzMin, this._diffusionResistanzMin)) &&
				(Util.NearEqual(other._diffusionResistanzMax, this._diffusionResistanzMax)) &&

				(Util.NearEqual(other._compressiveStrength, this._compressiveStrength)) &&
				(Util.NearEqual(other._tensileStrength, this._tensileStrength)) &&
				(Util.NearEqual(other._yieldPoint, this._yieldPoint)) &&

				(Util.NearEqual(other._elasticModulus, this._elasticModulus)) &&
				(Util.NearEqual(other._shearModulus, this._shearModulus)) &&
				(Util.NearEqual(other._poissonRatio, this._poissonRatio)) &&

				(Util.NearEqual(other._temperatureStrainRatio, this._temperatureStrainRatio));
		}

		/// <summary>
		/// Gets the HashCode of this instance.
		/// </summary>
		/// <returns>A 32-bit signed integer hash code.</returns>
		public override int GetHashCode()
		{
			// Only the name and token are included, because Equals compares the doubles with a
			// tolerance. A null name or token throws here.
			return this._name.GetHashCode()										^
				this._token.GetHashCode();
		}

		#endregion
	}

	#endregion
}
