using System;
using System.IO;
using System.Text;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Infragistics.Win.UltraWinDock;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CyVisu.Public;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.IO;
using Torvolio.CaltaRa;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed;
using Torvolio.CaltaRa.Elements.Profile;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed
{
	/// <summary>
	/// Contains information about generic flat roof opposed modules
	/// </summary>
	[Serializable]
	[ClassVersion(104)]
	public class GenericFlatOpposedProperties : FlatRoofBaseProperties, ICyDialogPageProvider
	{
		//-----------------------------------------------------------------------------------------

		#region		Member

		private const int						VERSION										= 104;

		private const double					DEFAULT_PROFILE_WIDTH						= 0.04;

		private const double					DEFAULT_PROFILE_HEIGHT						= 0.06;

		internal static readonly string			DEFAULT_STAND_FILE							= "Stand.cyg";

		internal static readonly string			MODUL_SV_235							    = @"*\Flat\Solar_vertikal\SV-235-2.cyg";


		internal	static readonly string[]     PATH_PROFILE_H                              = new[] { @"*\GenericSolar\FlatRoof.profile" };

		private		string						m_profileFileH;
		private		string						m_standFile;
		private		bool						m_standOnTheEnds							= false;
		private		double						m_moduleDistance							= 0.05;
		private		double						m_ridgeDistance;
		private		double						m_standDistance								= 1.02;
		private		Profile2					m_profileFile;
		private		double						m_profileHeightH;
		private     double                      m_profileWidthH;
		private		ISceneNode					m_nodeStand;
		private		Vector2						m_fieldSize;

		private	double						m_standLengthY								=1.00;
		private ISceneNode					m_solarModul1;
		private	bool						m_bShadowDistAuto							= true;
		private	string						m_clampId1									= "1536";
		private	string						m_clampId2									= "2536";
		private double                      m_moduleSlopeRad								= 10;
		private double						m_axisDistance								= 0.85;
		private ModulesDisplayFilter		m_modulesDisplayFilter;
		private bool						m_isOneTurn									= true;
		private eModulOrientation			m_moduleOrientation;

		#endregion	// Member

		//-----------------------------------------------------------------------------------------

		#region		Constructors and Destructor
		/// <summary>
		/// 	Initializes a new instance of the <see cref="GenericFlatOpposedProperties" /> class.
		/// </summary>
		public GenericFlatOpposedProperties() : this(typeof(BaseSolarArea), 0)
		{
		}

		/// <summary>
		/// 	Initializes a new instance of the <see cref="GenericFlatOpposedProperties" /> class.
		/// </summary>
		/// <param name="baseObjectType">
		/// 	Set the base object type.
		/// </param>
		/// <param name="subType">
		/// 	The object subType.
		/// </param>
		public GenericFlatOpposedProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
		{
			// Paths must be set before readSetup at the end of this constructor, because that
			// method resolves and loads them.
			m_profileFileH              = PATH_PROFILE_H[0];
			m_standFile                 = DEFAULT_STAND_FILE;
			objectFile					= MODUL_SV_235;
			PeakPower = 250;

			//
			// create a new ModulesDisplayFilter object.
			//
			m_modulesDisplayFilter = new ModulesDisplayFilter();

			//
			// Store width, height
			//
			readSetup();
		}

		/// <summary>
		/// 	Initializes a new instance of the <see cref="GenericFlatOpposedProperties" /> class.
		/// </summary>
		/// <param name="source"> 
		/// 	The source.
		///		<para><strong>!!! Should not be 'null'.</strong></para>
		/// </param>
		/// <exception cref="BaseArgumentNullException">
		/// 	<para>Thrown when <paramref name="source"/> is 'null'.</para>
		/// </exception>
		public GenericFlatOpposedProperties(GenericFlatOpposedProperties source) : base(source)
		{
			// alle private Werte hinuebernehmen
			// with massive copy values		
			if (source == null)
				throw new BaseArgumentNullException("source");
			// The copy also triggers readSetup on the new instance.
			source.CopyPrivateValues(this);
			
		}

		/// <summary>
		/// 	Initializes a new instance of the <see cref="GenericFlatOpposedProperties" /> class.
		/// </summary>
		/// <param name="info">
		///		The serialization-info that holds the serialized object data.
		/// </param>
		/// <param name="context">
		///		The streaming-context that holds the serialization-information for this object.
		///		In this implementation context is not in use.
		/// </param>
		protected GenericFlatOpposedProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			try
			{
				m_profileFileH		        = info.GetString("profileFileH");
				m_standFile                 = info.GetString ("standFile");
				m_standOnTheEnds			= info.GetBoolean("standOnTheEnds");
				m_moduleDistance            = info.GetDouble("modulDistance");
				m_ridgeDistance             = info.GetDouble("ridgeDistance");
				m_standDistance             = info.GetDouble("standDistance");
				m_bShadowDistAuto           = info.GetBoolean("shadowDistAuto");
				m_moduleSlopeRad					= info.GetDouble("moduleSlope");

				// The orientation is stored as an enum value and cast back. Adding enum members
				// changes nothing for stored data only if existing numeric values stay put.
				m_moduleOrientation         = (eModulOrientation)info.GetValue("moduleOrientation", typeof(System.Enum));
				
				// Data at version 102 or below has no clamp ids. Field initializers run before
				// this constructor, so those objects keep "1536" and "2536".
				if (DataVersion > 102)
				{
					m_clampId1                  = info.GetString("clampId");
					m_clampId2                  = info.GetString("midClampId");
				}

				// Versions up to 103 keep the default true for the flag.
				if (DataVersion > 103)
					m_isOneTurn             = info.GetBoolean("isOneTurn");
			}
			catch (Exception e)
			{
				// Fields read before a missing entry keep their loaded values. Fields after it
				// keep their initial values, and no exception reaches the caller.
				Logging.Log(this, e);
			}
		}//GenericFlatOpposedProperties

		#endregion	// Constructors and Destructor

		//-----------------------------------------------------------------------------------------

		#region		Members of CyDialogData (protected, public)

		/// <summary>
		/// Copies values from this instance to the destination object.
		/// </summary>
		/// <param name="destination"> 
		/// 	Destination <see cref="CyDialogData"/> class object.
		///		<para><strong>!!! Must be <see cref="CyDialogData"/> type.</strong></para>
		/// </param>
		/// <exception cref="BaseArgumentNullException">
		/// 	<para>Thrown when <paramref name="destination"/>is 'null'.</para>
		/// </exception>
        /// <exception cref="BaseArgumentException">
        ///     <para>Thrown when <paramref name="destination"/>is 'not the correct type.</para>
        /// </exception>
        public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");

			// Copying onto itself returns early. CopyPrivateValues would otherwise reload and
			// dispose this instance's own nodes.
			if ((object)destination == (object)this)
				return;

			GenericFlatOpposedProperties destinationProperties = destination as GenericFlatOpposedProperties;
			if (destinationProperties == null)
				throw new BaseArgumentException("Parameter has not type 'FlatSolarPanelProperties'.", "destination");

			// Base values go first, so readSetup inside CopyPrivateValues sees the copied
			// ObjectFile.
			base.CopyValuesTo(destinationProperties);
			CopyPrivateValues(destinationProperties);

		}

		/// <summary>
		/// Reads configuration defaults by the specified.
		/// </summary>
		/// <param name="eventArgs">
		/// The <see cref="CyDialogDefaultsEventArgs"/> instance containing the configuration data.
		/// 	<para><strong>!!! Should not be 'null'.</strong></para>
		/// </param>
		/// <returns>'true' if defaults were read, otherwise 'false'.</returns>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{

			#region	Checking & Declarations

			CyConfigCategory configuration = eventArgs.ConfigCategory;
			if (configuration == null)
				return false;

			#endregion	// Checking & Declarations

			#region	Reading values of CyConfigCategory (Settings)

			base.ReadDefaults(eventArgs);

			// GenericFlatOpposedProperties
			PeakPower = configuration.GetValue("PeakPower", 0d);
			// This value may be a path relative to the profile category defaults. ProfileFileH
			// resolves it when read.
			m_profileFileH = configuration.GetValue<string>("profileFileH", PATH_PROFILE_H[0]);
			m_standFile = configuration.GetValue<string>("standFile", DEFAULT_STAND_FILE);
			m_moduleDistance = configuration.GetValue("modulDistance", m_moduleDistance);
			m_ridgeDistance = configuration.GetValue("ridgeDistance", m_ridgeDistance);
			m_standDistance = configuration.GetValue("standDistance", m_standDistance);
			// The configuration default is true, unlike the field initializer false. Reading
			// defaults without a stored entry therefore enables stands on the ends.
			m_standOnTheEnds = configuration.GetValue("standOnTheEnds", true);
			m_bShadowDistAuto = configuration.GetValue("shadowDistAuto", true);
			#endregion	// Reading values of CyConfigCategory (Settings)

			return true;

		}

		/// <summary>
		/// Writes configuration defaults by the specified.
		/// </summary>
		/// <param name="eventArgs">
		/// The <see cref="CyDialogDefaultsEventArgs"/> instance containing the configuration data.
		/// 	<para><strong>!!! Should not be 'null'.</strong></para>
		/// </param>
		/// <returns> 'true' if defaults were saved, otherwise 'false'.</returns>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{

			#region	Checking & Declarations

			CyConfigCategory categorySetup = eventArgs.ConfigCategory;
			if (categorySetup == null)
				return false;

			#endregion	// Checking & Declarations

			#region	Store values into CyConfigCategory (Settings)

			base.WriteDefaults(eventArgs);

			// GenericFlatOpposedProperties
			categorySetup.SetValue("PeakPower", PeakPower);
			categorySetup.SetValue("profileFileH", m_profileFileH);
			categorySetup.SetValue("standFile", m_standFile);
			categorySetup.SetValue("modulDistance", m_moduleDistance);
			categorySetup.SetValue("ridgeDistance", m_ridgeDistance);
			categorySetup.SetValue("standDistance", m_standDistance);
			categorySetup.SetValue("standOnTheEnds", m_standOnTheEnds);
			categorySetup.SetValue("shadowDistAuto", m_bShadowDistAuto);

			#endregion	// Store values into CyConfigCategory (Settings)

			// save it
			return categorySetup.Configuration.PersistChanges();

		}

		#endregion	// Members of CyDialogData

		//-----------------------------------------------------------------------------------------

		#region		Members of ICyDIalogPageProvider (public)

		/// <summary>
		/// 	Adds the custom <see cref="CyDialogPage"/> objects to the argument
		///		<strong> args</strong>.
		/// </summary>
		/// <param name="args">
		///		<see cref="CyDialogPageArgs"/> instance containing the all
		///		<see cref="CyDialogPage"/> objects.
		/// </param>
		/// <returns>
		///		'true'
		///		<para>... if <see cref="CyDialogPage"/> has been added.</para>
		///
		///		'false'
		///		<para>... if nothing has been added.</para>
		///		<para>... if parameter 'args' is 'null'.</para>
		/// </returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
				return false;

			//----------------------
			// create page instance
			//----------------------		
			GenericFlatOpposedPropertiesPage page = new GenericFlatOpposedPropertiesPage();
			page.SetDataReference(this);
			page.ListImage = Resources.Images.imgSolarPlant32;
			page.TreeImage = Resources.Images.imgSolarPlant16;
			page.Text = Resources.Strings.strGenericFlatRoofSingular;
			// A page with a parent node is nested under it. Otherwise it goes at the container's
			// top level.
			if (args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(page);
			else
				args.PageContainer.PageNodes.Add(page);

			return true;
		}//AddDialogPages

		#endregion	// Members of ICyDIalogPageProvider

		//-----------------------------------------------------------------------------------------

		#region		Members of ICloneable (public)

		/// <summary>
		/// Creates a new object that is a copy of the current instance.
		/// </summary>
		/// <returns>
		/// 	<para>A new object that is a copy of this instance.</para>
		/// </returns>
		public override object Clone()
		{
			return new GenericFlatOpposedProperties(this);

		}//Clone

		#endregion	// Members of ICloneable

		//-----------------------------------------------------------------------------------------

		#region		Members of ISerializable (public)
		/// <summary>
		/// Serializes this object data to the passed <see cref="SerializationInfo"/>.
		/// </summary>
		/// <param name="info">
		/// The <see cref="SerializationInfo"/> to populate with serialized data.
		/// </param>
		/// <param name="context">
		/// The destination (see <see cref="StreamingContext"/>) for this serialization.
		/// </param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The version must be set before the base writes it, so the deserialization
			// constructor can test DataVersion.
			DataVersion = VERSION;

			base.GetObjectData(info, context);

			info.AddValue("profileFileH", m_profileFileH);
			info.AddValue("standFile", m_standFile);
			info.AddValue("standOnTheEnds", m_standOnTheEnds);
			info.AddValue("modulDistance", m_moduleDistance);
			info.AddValue("ridgeDistance", m_ridgeDistance);
			info.AddValue("standDistance", m_standDistance);
			info.AddValue("shadowDistAuto", m_bShadowDistAuto);

			info.AddValue("moduleSlope", m_moduleSlopeRad);

			info.AddValue("moduleOrientation", m_moduleOrientation);
			info.AddValue("clampId", m_clampId1);
			info.AddValue("midClampId", m_clampId2);
			info.AddValue("isOneTurn", m_isOneTurn);
			
		}//GetObjectData
		#endregion	// Members of ISerializable

		//-----------------------------------------------------------------------------------------

		#region		Members of BaseSolarProperties

		/// <summary>
		/// 	Init the rebuild process.
		/// </summary>
		public override void InitRebuild()
		{
		}

		/// <summary>
		/// 	Gets the element type.
		/// </summary>
		/// <value>
		///		<para>
		///		'GenericFlatOpposedElement'.
		///		</para>
		/// </value>
		public override Type RowElementType
		{
			get
			{
				return typeof(GenericFlatOpposedElement);
			}
		}

		public override double ModulProjectionHeight
		{
			get
			{
				// The module geometry loads lazily. Without it, width and height would still hold
				// stale or default values.
				if ((m_solarModul1 == null))
					readSetup();

				if (m_moduleOrientation == eModulOrientation.horizontal)
				{
					// This is the rise of the tilted edge above the roof. For example, 1.65 ×
					// sin(10°) ≈ 0.29. Horizontal orientation uses width because the module lies
					// rotated.
					return width * Math.Sin(m_moduleSlopeRad * Math.PI / 180);
				}
				return height * Math.Sin(m_moduleSlopeRad * Math.PI / 180);
			}
		}//ModulProjectionHeight

		/// <summary>
		/// Returns the bbox x, y size of maximal bbox.
		/// </summary>
		/// <value>
		/// The x and y extend including stand and cutDisance.
		/// </value>
		public override Vector2 FieldSize
		{
			get
			{
				// The field is created lazily here and filled only by readSetup.
				if (m_fieldSize == null)
				{
					createField();
				}
				return m_fieldSize;
			}
		}//get: FieldSize

		#endregion	// Members of BaseSolarProperties

		//-----------------------------------------------------------------------------------------

		#region		Member of FlatBase.ModuleProperties Interface

		//--------------------------------------- TypeName -------------------------------------//
		/// <summary>
		/// Name of the module.
		/// </summary>
		public string TypeName
		{
			get
			{
				return Resources.Strings.strModule1;
			}//End get
		}//End property TypeName

		//-------------------------------------- ModuleFile ------------------------------------//
		/// <summary>
		/// File-path of module core (*.cyg).
		/// </summary>
		public string ModuleFile
		{
			get
			{
				return this.ObjectFile;
			}//End get
		}//End property ModuleFile

		#endregion	// Members of FlatBase.ModuleProperties Interface

		//-----------------------------------------------------------------------------------------

		#region		Member of FlatBase.NodePlants Interface

		//--------------------------------------- StandFile ------------------------------------//
		/// <summary>
		/// File name of the stand (single).
		/// </summary>
		public string StandFile
		{
			get
			{
				return m_standFile;
			}//End get
			set
			{
				m_standFile = value;
			}//End set
		}//End property StandFile


		//---------------------------- GetProfileFile ----------------------------------------//
		/// <summary>
		/// Gets the profile file name string.
		/// </summary>
		/// <returns> File name to profile </returns>
		public string GetProfileFile(eProfileMountingType direction)
		{
			switch (direction)
			{
				case eProfileMountingType.horizontal:
					return ProfileFileH;
				case eProfileMountingType.lengthwise:
					// Only horizontal mounting has a profile, so lengthwise returns null like
					// unknown values.
					return null;
				default:
					return null;
			}//switch:direction
		}//End Method GetProfileFile



		//----------------------- StandOnTheEnds --------------------------//
		/// <summary>
		/// Stand on the ends or in the middle
		/// </summary>
		public bool StandOnTheEnds
		{
			get
			{
				return m_standOnTheEnds;
			}//End get
			set
			{
				m_standOnTheEnds = value;
			}//End set
		}//End property StandOnTheEnds


		//*---------------------------- ModuleDistance-----------------------------*//
		/// <summary>
		/// Distance between two modules
		/// </summary>
		public double ModuleDistance
		{
			get
			{
				return m_moduleDistance;
			}
			set
			{
				m_moduleDistance = value;
			}
		}//ModuleDistance
		//*---------------------------- StandDistance--------------------------------*//
		/// <summary>
		/// Distance between stands
		/// </summary>
		public double StandDistance
		{
			get
			{
				return m_standDistance;
			}
			set
			{
				m_standDistance = value;
			}
		}//StandDistance

		//*---------------------------- ShadowDistAuto-----------------------------*//
		/// <summary>
		/// Calculate shaddow distance automatically
		/// </summary>
		public bool ShadowDistAuto
		{
			get
			{
				return m_bShadowDistAuto;
			}
			set
			{
				m_bShadowDistAuto = value;
			}
		}//ShadowDistAuto


		//*---------------------------- ProfileFileH--------------------------------*//
		/// <summary>
		/// Get or set the value defines the profile file name of Profiles into
		/// flat roof width direction
		/// </summary>
		/// <value>
		/// 	The profile File width direction.
		/// </value>
		public string ProfileFileH
		{
			get
			{
				if (!string.IsNullOrEmpty(m_profileFileH))
				{
					return GetAbsolutePath(m_profileFileH);
				}
				return string.Empty;
			}
			set
			{
				// An empty value is stored as given. A non-empty path that is neither relative nor
				// an existing file makes GetModifiedPath return null, and the old value is kept.
				if (string.IsNullOrEmpty(value))
				{
					m_profileFileH = value;
					return;
				}

				//-----------------------------------
				// modify
				//-----------------------------------
				string modified = GetModifiedPath(value);
				if (!string.IsNullOrEmpty(modified))
				{
					m_profileFileH = modified;
				}
			}
		}
		//*---------------------------- ProfileHeightH-----------------------------*//
		/// <summary>
		/// Gets the profile height.
		/// </summary>
		public double ProfileHeightH
		{
			get
			{
				return m_profileHeightH;
			}
		} //ProfileHeightH

		public double ProfileWidthH
		{
			get
			{
				return m_profileWidthH;
			}
		}
		//*---------------------------- ModulesDisplayFilter------------------------*//
		/// <summary>
		/// Gets the module display filter.
		/// </summary>
		public ModulesDisplayFilter ModulesDisplayFilter
		{
			get
			{
				return m_modulesDisplayFilter;
			}
			set
			{
				m_modulesDisplayFilter = value;
			}
		} //ModulesDisplayFilter

		#endregion	// -------------------

		//-----------------------------------------------------------------------------------------

	 

		#region		Public Properties
 
		public string EndClampId
		{
			get
			{
				return m_clampId1;
			}
			set
			{
				m_clampId1 = value;
			}
		}

		public string MidClampId
		{
			get
			{
				return m_clampId2;
			}
			set
			{
				m_clampId2 = value;
			}
		}

		#endregion	// Public Properties



		#region		Public Properties

		public ISceneNode NodeStand
		{
			get
			{
				return m_nodeStand;
			}
			set
			{
				m_nodeStand = value;
			}
		}

		public double StandLengthY
		{
			get
			{
				return m_standLengthY;
			}
		}

		public ISceneNode SolarModule
		{
			get
			{
				return m_solarModul1;
			}
			set
			{
				m_solarModul1 = value;
			}
		}

		public double ModuleSlope
		{
			get
			{
				return m_moduleSlopeRad;
			}
			set
			{
				m_moduleSlopeRad = value;
			}
		}

		public double RidgeDistance
		{
			get
			{
				return m_ridgeDistance;
			}
			set
			{
				m_ridgeDistance = value;
			}
		}//RidgeDistance
 
		public double AxisDistance
		{
			get
			{
				return m_axisDistance;
			}
		}

		#endregion	// Public Properties


		#region		Internal and Private Members

		internal void createField()
		{
			if (m_fieldSize == null)
			{
				m_fieldSize = new Vector2();
			}
		}


		/// <summary>
		/// Gets the profile file name. This can be used for serialization.
		/// </summary>
		/// <param name="filePath">
		/// File-path to store.
		///		<para><strong>!!! Can not be null or empty!</strong></para>
		/// </param>
		/// <returns>
		/// 	A file name of the profile file.
		/// </returns>
		internal static string GetModifiedPath(string filePath)
		{
			//------------------------------------
			// Pre-conditions
			//------------------------------------
			if (string.IsNullOrEmpty(filePath))
				return null;

			string modifiedPath			= null;

			//------------------------------------
			// Check whether path is relative
			//------------------------------------
			if (PathListItem.IsRelativePath(filePath) == true)
				return filePath;

			
			//------------------------------------
			// Check whether path is delivered with the application
			//------------------------------------
			if (System.IO.File.Exists(filePath) == true)
			{	
				// Existing files under a profile default folder are stored relative to it. Other
				// existing files stay absolute.
				IFileTypeCategory category =  IOManager.IOCategories[AECCategoryType.CategoryPlantProfile];
				if (category != null)
					modifiedPath		=  category.DefaultPaths.GetRelativePath(filePath) ?? filePath;
				else
					modifiedPath = filePath; 
			}
			return modifiedPath;
		}//GetModifiedPath

 		/// <summary>
		/// Computes the absolute path.
		/// </summary>
		/// <param name="filePath">
		/// File path to profile into "Hausintern"
		/// </param>
		/// <returns>
		/// string - Absolute path name
		/// </returns>
		internal static string GetAbsolutePath(string filePath)
		{
			// Without a profile category, the path is returned unchanged.
			IFileTypeCategory category =  IOManager.IOCategories[AECCategoryType.CategoryPlantProfile];
			if (category != null)
				return category.DefaultPaths.GetAbsolutePath(filePath);

			return filePath;
		}//GetAbsolutePath



		public Solid CreateProfileSolid(Line3 axis, double slope)
		{
			if (axis == null || Util.NearZero(axis.Length))
				return null;
            // Without a profile loaded by readSetup, no solid can be built and the method returns
            // null.
            if (m_profileFile == null)
                return null;
			Poly3 axis1 = m_profileFile.GetPoly3(true);
			// The profile is first rotated about Y, then tilted about X by the slope in radians,
			// then moved to the axis start.
			Matrix4 m1 = Matrix4.RotationY(0, -1) * Matrix4.RotationX(Math.Cos(slope), Math.Sin(slope)) * Matrix4.Translation(axis.p1);
			axis1.Transform(m1);
			axis1.Closed = true;

			Solid solid1 = new Solid();
			// The sweep runs along the axis vector, so the solid spans p1 to p2. A zero-length
			// axis was rejected above.
			solid1.Sweep(axis1, (axis.p2 - axis.p1));
			return solid1;
		}//CreateProfileSolid

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			readSetup();
		}


		public bool IsOneTurn
		{
			get
			{
				return m_isOneTurn;
			}
		}


		internal eModulOrientation ModuleOrientation
		{
			get
			{
				return m_moduleOrientation;
			}
			set
			{
				m_moduleOrientation = value;
			}
		}

		internal void readSetup()
		{
			try
			{
			  // The field size object must exist before the module block writes x and y into it.
			  createField();

			  IFileTypeCategory cat = IOManager.IOCategories[AECCategoryType.CategoryPlantProfile];
			  if (cat == null)
				 return;
			  if (cat.IORegister == null)
				 return;

			  #region Load ProfileFile
			  //
			  // Get the ProfileLoader
			  //
			  ProfileLoader loader = (cat.IORegister.FindLoaderByExtension("test.profile")) as ProfileLoader;
			  if (loader == null)
				 return;

            var xpath                        = ProfileFileH;
            // A missing or empty profile path falls back to a 0.04 × 0.06 rectangle, so the
            // profile solid can still be swept.
            if (string.IsNullOrEmpty(xpath) || !File.Exists(xpath))
                m_profileFile                    = new Profile2(Poly2.CreateShapeRectangular(DEFAULT_PROFILE_WIDTH, DEFAULT_PROFILE_HEIGHT));
            else
                m_profileFile                    = loader.Load(xpath) as Profile2;
            // Height resets to 0 when the loader returns something other than Profile2. Width
            // keeps its previous value in that case.
            m_profileHeightH = 0;

            if (m_profileFile != null)
            {
                 m_profileHeightH         = m_profileFile.GetBBox().Height;
                 m_profileWidthH          = m_profileFile.GetBBox().Width;
            }
                //? (load profile)
            #endregion

            #region Stand
            // standFile
            try
            {
                string standfile = Path.Combine(SolarPlants.PlugInDataPath, SolarPlants.StandsFolder);
                standfile        = Path.Combine(standfile, m_standFile);

                // The loaded file path is kept in a static on the element type. A stand is
                // reloaded only when a different file resolves or this instance has none.
                // Instances that share the same file skip loading, so their m_nodeStand can stay
                // null.
                if (string.Compare(GenericFlatOpposedElement.profileCacheName, standfile, StringComparison.OrdinalIgnoreCase) != 0 || m_nodeStand == null)
                {
                    if (File.Exists(standfile))
                    {
                        // The previous node is disposed before it is replaced. Copies made by
                        // CopyPrivateValues hold the same reference.
                        if (m_nodeStand != null)
                            SceneManager.DisposeSceneNode(m_nodeStand);
                        m_nodeStand            = SceneManager.LoadSceneNode(standfile);
                        m_nodeStand.HardCenterObject();
                        GenericFlatOpposedElement.profileCacheName = standfile;
                    }//? (exist file)
                }//? (not null)
            }
            catch
            {
                // If stand loading throws, the stand file name becomes null. Combining a null name
                // on a later run throws again and lands here.
                m_standFile			= null;
                GenericFlatOpposedElement.profileCacheName = "";
            }

            #endregion
            #region Module
            // Module
            try
            {
                // When ObjectFile is null, the path is rebuilt from the objectFile field with an
                // Archiv subfolder inserted before the file name.
                if (this.ObjectFile == null)
	                {
	                   string val = Path.Combine (Path.GetDirectoryName(objectFile) , @"Archiv");
	                   this.ObjectFile = Path.Combine (val, Path.GetFileName(objectFile));
	                }

                string strModul			= this.ObjectFile;
                // This is the same caching rule as the stand, keyed on the static module file. The
                // object matrix is also stored statically, so every element shares the last loaded
                // module's matrix.
                if (string.Compare(GenericFlatOpposedElement.moduleCacheName, strModul, StringComparison.OrdinalIgnoreCase) != 0 || m_solarModul1 == null)
                {
                    if (File.Exists(strModul))
                    {
                        if (m_solarModul1 != null)
                            SceneManager.DisposeSceneNode(m_solarModul1);
                        m_solarModul1      = SceneManager.LoadSceneNode(strModul);
                        m_solarModul1.HardCenterObject();
                        GenericFlatOpposedElement.m_objectMatrix	= SolarPlants.GetObjectMatrix(m_solarModul1);
                        GenericFlatOpposedElement.moduleOutline2D      = SolarPlants.RetrieveV2dObjects(m_solarModul1);
                        GenericFlatOpposedElement.moduleCacheName      = strModul;
                    }//? (exist file)
                }//? (not null)

                if (m_solarModul1 != null)
                {
	                   Vector3 extends = m_solarModul1.GetWorldExtends();		
	                   if (extends != null)
	                   {
	                      // Infinite extents mean the loaded node has no usable bounds. It is
	                      // reloaded once and measured again, and no further retry follows.
	                      if (double.IsInfinity(extends.x) == true)
	                      {
		                  SceneManager.DisposeSceneNode(m_solarModul1); 
		                  m_solarModul1      = SceneManager.LoadSceneNode(strModul);
		                  m_solarModul1.HardCenterObject();
		                  GenericFlatOpposedElement.m_objectMatrix	= SolarPlants.GetObjectMatrix(m_solarModul1);
		                  GenericFlatOpposedElement.moduleCacheName      = strModul;
		                  extends = m_solarModul1.GetWorldExtends();
	                      }
	                      // width, height and depth come from the centred module's world extents.
	                      // ModulProjectionHeight and the field size depend on them.
	                      width  = extends.x;
	                      height = extends.y;
	                      depth  = extends.z;
	                   }

	                   if (m_moduleOrientation == eModulOrientation.horizontal)
	                   {
		                  m_fieldSize.x = height;
		                  // Two modules lean back to back, so the row depth is twice the module's
		                  // ground projection. For example, width 1.0 at a 10° slope gives 1.0 ×
		                  // cos(10°) × 2 ≈ 1.97. The field is read in degrees here and converted
		                  // to radians inline.
		                  m_fieldSize.y = width * Math.Cos(m_moduleSlopeRad * Math.PI / 180) * 2;
	                   }
	                   else
	                   {
			               m_fieldSize.x = width;
			               // This mirrors the horizontal case with width and height swapped. For
			               // example, height 1.65 at 10° gives 1.65 × 0.985 × 2 ≈ 3.25.
			               m_fieldSize.y = height * Math.Cos(m_moduleSlopeRad * Math.PI / 180) * 2;
	                   }

	                   // The module gap widens each row along x and the ridge gap deepens it along
	                   // y. Both are added after the slope projection, so they are not tilted.
	                   m_fieldSize.x += m_moduleDistance;
	                   m_fieldSize.y += m_ridgeDistance;

			           if (m_moduleOrientation != eModulOrientation.horizontal)
			           {
					        if (m_moduleOrientation != eModulOrientation.vertical || m_standOnTheEnds)
					        {
						        if (m_moduleOrientation == eModulOrientation.vertical && m_standOnTheEnds)
						        {
							        // When the modules stand vertically and stands sit on the
							        // ends, the stand spacing is overwritten with the row's x
							        // size, so one stand pair falls at each module gap. Any
							        // StandDistance set earlier is lost on every readSetup in that
							        // case. In all other orientation and stand combinations the
							        // stored value is kept.
							        m_standDistance = m_fieldSize.x;
						        }
					        }
					  }
			     }//? (not null)

			  #endregion

            }catch
				{
					// Any failure in the module block clears the stand file, both here and in the
					// static cache. The next readSetup then compares against an empty string and
					// reloads.
					m_standFile			= null;
					GenericFlatOpposedElement.profileCacheName = "";
				}
            
			}
			catch (Exception ex)
            {
                Logging.Log(null, "Invalid setup - module object data not found!", ex, LoggingType.Error);
            }//catch

		}//readSetup



		private void CopyPrivateValues(GenericFlatOpposedProperties destination)
		{
			destination.m_profileFileH = m_profileFileH;
			destination.m_standFile = m_standFile;

			destination.m_nodeStand = m_nodeStand;
			destination.m_solarModul1 = m_solarModul1;

			destination.m_moduleDistance = m_moduleDistance;
			destination.m_ridgeDistance = m_ridgeDistance;
			destination.m_standDistance = m_standDistance;
			destination.m_standOnTheEnds = m_standOnTheEnds;

			destination.m_bShadowDistAuto = m_bShadowDistAuto;
			destination.m_clampId1 = m_clampId1;
			destination.m_clampId2 = m_clampId2;
			destination.m_modulesDisplayFilter = m_modulesDisplayFilter;
			destination.m_isOneTurn = m_isOneTurn;

            destination.m_moduleOrientation     = m_moduleOrientation;
            destination.m_moduleSlopeRad        = m_moduleSlopeRad;

			// The destination reloads its geometry from the copied file names. The scene node
			// references are shared, not duplicated, before readSetup may dispose them.
			destination.readSetup();
		}//CopyPrivateValues

		#endregion	// Internal and Private Members

		//-----------------------------------------------------------------------------------------	

	}//GenericFlatOpposedProperties
}//Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed
