namespace Brivelin.CyAEC.Elements.RoofPanels
{
	#region using

	using System;
	using System.Runtime.Serialization;
	using System.IO;
	using System.Windows.Forms;

	using Brivelin.PrilaZo;
	using Brivelin.CyGUI.Controls;
	using Brivelin.PrilaZo.Configuration;
	using Brivelin.PrilaZo.IO;
	using Brivelin.CyCore.Elements;
	using Brivelin.CyMath;
	using Brivelin.CyMath.Geo2D;
	using Brivelin.CyMath.Geo3D;
	using Brivelin.CySolid;
	using Brivelin.CyAEC.Elements.Profile;

	#endregion

	/// <summary>	A mounting system used for solar panels. </summary>
	[Serializable]
	public class RoofMountingData : UniqueObject<string>, ICopyable<RoofMountingData>
	{
		#region Private Fields

		private readonly byte _version = 9;

		/// <summary>	Name of the system. </summary>
		private string _name;

		/// <summary>	Comment of the system. </summary>
		private string _comment;

		private const byte _latestVersion = 9;

		/// <summary>	Path and name of profiles for this system - horizontal. </summary>
		private string _profileNameH;
		private string _profileNameHLower;

		/// <summary>	Path and name of profiles for this system - vertical. </summary>
		private string _profileNameV;

		/// <summary>	Path and name of end clamp for this system. </summary>
		private string _endClampNameH;

		/// <summary>	Path and name of mid clamp for this system. </summary>
		private string _midClampNameH;

		/// <summary>	Path and name of edge clamp for this system. </summary>
		private string _edgeClampNameH;

		/// <summary>	Path and name of roof hook for this system. </summary>
		private string _roofHookName;

		/// <summary>	Offset of the end clamp for this system. Null = Zero offset, Default = Zero offset. </summary>
		private Vector3 _endClampOffset;

		/// <summary>	Offset of the mid clamp for this system. Null = Zero offset, Default = Zero offset. </summary>
		private Vector3 _midClampOffset;

		/// <summary>	Offset of the edge clamp for this system. Null = Zero offset, Default = Zero offset. </summary>
		private Vector3 _edgeClampOffset;

		/// <summary>	Offset of the roof hook for this system. Null = Zero offset, Default = Zero offset. </summary>
		private Vector3 _roofHookOffset;

		/// <summary>	Distance ratio of the vertical (mid) clamp. From map bottom to top. </summary>
		private double _distancVert;

		/// <summary>	minimum extension of the horizontal rail for this system. </summary>
		private double _minExtensionHori, _minExtensionVert;

		/// <summary>	Normal extension of the horizontal rail for this system. </summary>
		private double _extensionHori, _extensionVert;

		/// <summary>	Maximum anchor distance - horizontal. </summary>
		private double _maxAnchorDistanceHori, _maxAnchorDistanceVert;

		/// <summary> The maximum anchor extension </summary>
		private double _maxAnchorExtension;

		/// <summary>
		/// The mounting profile data _horizontal (as long as <see cref="ProfileFileH" />
		/// has not been changed, yet)
		/// </summary>
		private RoofMountingProfile _profileDataH;
		private RoofMountingProfile _profileDataHLower;

		/// <summary>
		/// The mounting profile data _vertical (as long as <see cref="ProfileFileV" />
		/// has not been changed, yet)
		/// </summary>
		private RoofMountingProfile _profileDataV;

		/// <summary>	Horizontal profile. </summary>
		private Profile2 _profileHebel;
		private Profile2 _profileHebelLower;

		/// <summary>	Vertical profile. </summary>
		private Profile2 _profileGemini;

		/// <summary>	Height of the horizontal profile. </summary>
		private double _profileHeightH;
		private double _profileHeightHLower;

		/// <summary>	Height of the vertical profile. </summary>
		private double _profileHeightV;

		/// <summary>	Width of the horizontal profile. </summary>
		private double _profileWidthH;
		private double _profileWidthHLower, _profileWidthV;

		/// <summary>	Maximum extension - horizontal. </summary>
		private double _maxExtensionHori, _maxExtensionVert;

		/// <summary>	Height of the anchor below bottom side of profile. e.g. 12cm for a 10cm high profile </summary>
		private double _anchorHeight;

		/// <summary>	Flags indicating the mounting settings. </summary>
		private SolarMountingFlags _mountingFlags;

		/// <summary>	The custom flags, interpretation depends on plugin. </summary>
		private int _customFlags;

		/// <summary>	Custom mounting parameters. </summary>
		private double[] _customParams;

		/// <summary>	Distance ratio of the horizontal clamp. </summary>
		private double _distanceRatioHori;

		private Vector3 _profileOffsetH;
		private Vector3 _profileOffsetV;
		private string _shimName;
		private Vector3 _shimOffset;

		private const double defaultDistanceRatiohori = 0.5, defaultDistanceRatiovert = 0.5;
		private const double defaultMinExtension = 0.1;
		private const double defaultExtension = 0.1;
		private const double defaultMaxAnchorDistance = 1.5;
		private const double defaultMaxAnchorDistanceVert = 2.0;
		private const double defaultMaxExtension = 0.5;
		private const double defaultMaxAnchorExtension = 0.3;
		private const double defaultAnchorHeight = 0.12;
		private const double defaultProfileHeight = 0.06;
		private const double defaultProfileWidth = 0.04;

		private const SolarMountingFlags defaultMountingFlags = SolarMountingFlags.ProfileHorizontalTop |
		                                                        SolarMountingFlags.MountedOnVerticalAxes;

		private const int defaultCustomFlags = 0;

		private double _roofHookRotation;

		#endregion

		#region Construction

		/// <summary>	Initializes a new instance of the RoofMountingData class. </summary>
		/// <param name="empty">	true to create an empty data set. </param>
		public RoofMountingData(bool empty) : this((empty) ? string.Empty : "DefaultMountingSample")
		{
			if (empty)
			{
				_name = ResourceHelper.GetString("strNoMountingName");
			}
			else
			{
				_name = ResourceHelper.GetString("strDefaultMountingName");
				// The "*\" prefix marks each default file as a path relative to the search paths.
				// The getters resolve it later.
				_profileNameH = string.Format("*\\{0}", ResourceHelper.GetString("filDefaultProfileH"));
				_profileNameV = string.Format("*\\{0}", ResourceHelper.GetString("filDefaultProfileV"));
				_endClampNameH = string.Format("*\\{0}", ResourceHelper.GetString("filDefaultEndClamp"));
				_midClampNameH = string.Format("*\\{0}", ResourceHelper.GetString("filDefaultMidClamp"));
				_edgeClampNameH = string.Format("*\\{0}", ResourceHelper.GetString("filDefaultRailClamp"));
				_shimName = string.Format("*\\{0}", ResourceHelper.GetString("filDefaultShim"));
				_roofHookName = string.Format("*\\{0}", ResourceHelper.GetString("filDefaultRoofHook"));
				_endClampOffset = new Vector3(-0.005, 0, 0);
				_midClampOffset = new Vector3(0, 0, 0);
				_edgeClampOffset = new Vector3(0, 0, 0);
				_roofHookOffset = new Vector3(0, 0, 0);
				_profileOffsetV = new Vector3(0, 0, 0);
				_profileOffsetH = new Vector3(0, 0, 0);
				_shimOffset = new Vector3(0, 0, 0);
				_distancVert = defaultDistanceRatiovert;
				_distanceRatioHori = defaultDistanceRatiohori;
				_minExtensionHori = defaultMinExtension;
				_minExtensionVert = defaultMinExtension;
				// The normal extension starts equal to the minimum extension.
				_extensionHori = _minExtensionHori;
				_extensionVert = _minExtensionVert;
				_maxAnchorDistanceHori = defaultMaxAnchorDistance;
				_maxAnchorDistanceVert = defaultMaxAnchorDistanceVert;
				_maxAnchorExtension = defaultMaxAnchorExtension;
				_maxExtensionHori = defaultMaxExtension;
				_maxExtensionVert = defaultMaxExtension;
				_anchorHeight = defaultAnchorHeight;
				_mountingFlags = defaultMountingFlags;
				_customFlags = defaultCustomFlags;
				_customParams = null;
				// The default hook rotation is a quarter turn about the z-axis.
				_roofHookRotation = Math.PI / 2;
				// The default set uses defaultMountingFlags plus the WithProfiles flag.
				int mountingFlags = (int) _mountingFlags;
				FlagSet.SetFlag(ref mountingFlags, (int) SolarMountingFlags.WithProfiles);
				_mountingFlags = (SolarMountingFlags) mountingFlags;
			}
		}

		/// <summary>	Construct with name. </summary>
		/// <param name="identifier">	The name/identifier of the system. </param>
		public RoofMountingData(string identifier) : base(identifier)
		{
		}

		/// <summary>	Copy constructor. </summary>
		/// <param name="source">	Source for the. </param>
		public RoofMountingData(RoofMountingData source)
			: base(source)
		{
			// The copy constructor copies every value directly. It skips the identifier check that
			// CopyValuesTo performs.
			source.CopyValues(this);
		}

		/// <summary>	Initializes a new RoofMountingData from serialization data. </summary>
		/// <param name="info">   	The info. </param>
		/// <param name="context">	The context. </param>
		protected RoofMountingData(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Fields are read in version order. Keys written by later versions are read only when
			// the stored version is at least the version that added them. An older stream leaves
			// the newer fields at their defaults: null or zero.
			try
			{
				// This assignment to the readonly _version is allowed because it happens in a
				// constructor. It replaces the initializer value 9 with the version that was
				// stored.
				_version = info.GetByte("version");
				_name = info.GetString("name");
				_comment = info.GetString("comment");
				_profileNameH = info.GetString("profileFileH");
				_profileNameV = info.GetString("profileFileV");
				_endClampNameH = info.GetString("endClampFile");
				_midClampNameH = info.GetString("midClampFile");
				_edgeClampNameH = info.GetString("railClampFile");
				_roofHookName = info.GetString("roofHookFile");
				_endClampOffset = (Vector3) info.GetValue("endClampOffset", typeof(Vector3));
				_midClampOffset = (Vector3) info.GetValue("midClampOffset", typeof(Vector3));
				_edgeClampOffset = (Vector3) info.GetValue("railClampOffset", typeof(Vector3));
				_roofHookOffset = (Vector3) info.GetValue("roofHookOffset", typeof(Vector3));
				_distancVert = info.GetDouble("distanceRatioVert");
				_minExtensionHori = info.GetDouble("minExtensionHori");
				_minExtensionVert = info.GetDouble("minExtensionVert");
				_extensionHori = info.GetDouble("extensionHori");
				_extensionVert = info.GetDouble("extensionVert");
				_maxAnchorDistanceHori = info.GetDouble("maxAnchorDistanceHori");
				_maxAnchorDistanceVert = info.GetDouble("maxAnchorDistanceVert");
				_maxAnchorExtension = info.GetDouble("maxAnchorExtension");
				if (_version >= 2)
				{
					_profileDataH = (RoofMountingProfile) info.GetValue("profileDataH",
						typeof(RoofMountingProfile));
					_profileDataV = (RoofMountingProfile) info.GetValue("profileDataV",
						typeof(RoofMountingProfile));
				}
				if (_version >= 3)
				{
					_maxExtensionHori = info.GetDouble("maxExtensionHori");
					_maxExtensionVert = info.GetDouble("maxExtensionVert");
					_anchorHeight = info.GetDouble("anchorHeight");
					_mountingFlags = (SolarMountingFlags) info.GetInt32("mountingFlags");
					_customFlags = info.GetInt32("customFlags");
					_customParams = (double[]) info.GetValue("customParams", typeof(double[]));
				}
				if (_version >= 4)
				{
					_distanceRatioHori = info.GetDouble("distanceRatioHori");
				}
				if (_version >= 5)
				{
					_profileOffsetH = (Vector3) info.GetValue("profileOffsetH", typeof(Vector3));
					_profileOffsetV = (Vector3) info.GetValue("profileOffsetV", typeof(Vector3));
				}
				if (_version >= 6)
				{
					_shimName = info.GetString("shimFile");
					_shimOffset = (Vector3) info.GetValue("shimOffset", typeof(Vector3));
				}
				if (_version >= 7)
				{
					_roofHookRotation = info.GetDouble("roofHookRotation");
				}
				if (_version >= 8)
				{
					_profileNameHLower = info.GetString("profileFileHLower");
					_profileDataHLower = (RoofMountingProfile) info.GetValue("profileDataHLower",
						typeof(RoofMountingProfile));
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				_distanceRatioHori = defaultDistanceRatiohori;
				_distancVert = defaultDistanceRatiovert;
				_minExtensionHori = defaultMinExtension;
				_minExtensionVert = defaultMinExtension;
				_extensionHori = _minExtensionHori;
				_extensionVert = _minExtensionVert;
				_maxAnchorDistanceHori = defaultMaxAnchorDistance;
				_maxAnchorDistanceVert = defaultMaxAnchorDistanceVert;
				_maxAnchorExtension = defaultMaxAnchorExtension;
				_anchorHeight = defaultAnchorHeight;
				_mountingFlags = defaultMountingFlags;
			}
		}

		/// <summary>	Creates a deep copy of this object. </summary>
		/// <returns>	A copy of this object. </returns>
		public override object Clone()
		{
			return new RoofMountingData(this);
		}

		/// <summary>
		/// Sets the desired info.Info, specifying
		/// the <see cref="SerializationInfo" />.
		/// </summary>
		/// <param name="info">   	[in,out] The info. </param>
		/// <param name="context">	The context. </param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// The file always records the newest version and writes every key, so the
			// constructor's version gates accept it. A new field needs a higher _latestVersion and
			// a matching gate.
			info.AddValue("version", _latestVersion);
			info.AddValue("name", _name);
			info.AddValue("comment", _comment);
			info.AddValue("profileFileH", _profileNameH);
			info.AddValue("profileFileV", _profileNameV);
			info.AddValue("endClampFile", _endClampNameH);
			info.AddValue("midClampFile", _midClampNameH);
			info.AddValue("railClampFile", _edgeClampNameH);
			info.AddValue("roofHookFile", _roofHookName);
			info.AddValue("endClampOffset", _endClampOffset);
			info.AddValue("midClampOffset", _midClampOffset);
			info.AddValue("railClampOffset", _edgeClampOffset);
			info.AddValue("roofHookOffset", _roofHookOffset);
			info.AddValue("distanceRatioVert", _distancVert);
			info.AddValue("minExtensionHori", _minExtensionHori);
			info.AddValue("minExtensionVert", _minExtensionVert);
			info.AddValue("extensionHori", _extensionHori);
			info.AddValue("extensionVert", _extensionVert);
			info.AddValue("maxAnchorDistanceHori", _maxAnchorDistanceHori);
			info.AddValue("maxAnchorDistanceVert", _maxAnchorDistanceVert);
			info.AddValue("maxAnchorExtension", _maxAnchorExtension);
			info.AddValue("profileDataH", _profileDataH);
			info.AddValue("profileDataV", _profileDataV);
			info.AddValue("maxExtensionHori", _maxExtensionHori);
			info.AddValue("maxExtensionVert", _maxExtensionVert);
			info.AddValue("anchorHeight", _anchorHeight);
			info.AddValue("mountingFlags", (int) _mountingFlags);
			info.AddValue("customFlags", _customFlags);
			info.AddValue("customParams", _customParams);
			info.AddValue("distanceRatioHori", _distanceRatioHori);
			info.AddValue("profileOffsetH", _profileOffsetH);
			info.AddValue("profileOffsetV", _profileOffsetV);
			info.AddValue("shimFile", _shimName);
			info.AddValue("shimOffset", _shimOffset);
			info.AddValue("roofHookRotation", _roofHookRotation);
			info.AddValue("profileFileHLower", _profileNameHLower);
			info.AddValue("profileDataHLower", _profileDataHLower);
		}

		/// <summary>
		/// Copies this objects' value to the given destination.
		/// Not all of this objects' values will be copied to the destination!
		/// Every Identifier can only exist once in the <see cref="destination" /> object.
		/// </summary>
		/// <exception cref="ArgumentNullException"></exception>
		/// <param name="destination">	The destination of the values. </param>
		public virtual void CopyValuesTo(RoofMountingData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			if (destination == this)
				return;

			// Values are copied only between objects with the same identifier. For any other
			// target the call returns silently.
			if (!destination.Identifier.Equals(Identifier))
				return;

			CopyValues(destination);
		}

		/// <summary>
		/// Copies the given objects' values to this object.
		/// Not all of the given objects' values will be copied!
		/// Every Identifier can only exist once in the <see cref="source" /> object.
		/// </summary>
		/// <param name="source">	Source of the values. </param>
		public virtual void CopyValuesFrom(RoofMountingData source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			if (source == this)
				return;

			// This delegates to the source, so the identifier rule in CopyValuesTo applies here as
			// well.
			source.CopyValuesTo(this);
		}

		#endregion

		#region Basic Properties
		/// <summary>	Check whether we have a mounting construction. If no profiles are loaded, we don't have one. </summary>
		public bool HasMountingConstruction => !string.IsNullOrEmpty(Identifier);

		/// <summary>	Mounting construction depth. </summary>
		public double MountingConstructionDepth
		{
			get
			{
				// Only rails whose shape is loaded count toward the depth. The lower horizontal
				// rail never adds to it. Example: 0.06 and 0.04 high rails give a depth of 0.10.
				if (!HasMountingConstruction)
					return 0;
				var depth = 0.0;
				if (_profileHebel != null)
					depth += _profileHeightH;
				if (_profileGemini != null)
					depth += _profileHeightV;
				return depth;
			}
		}

		/// <summary>	Gets or sets the comment. </summary>
		public string Comment { get { return _comment; } set { _comment = value; } }

		/// <summary>	Gets or sets the horizontal profile name. </summary>
		public string ProfileFileH
		{
			get
			{
				if (string.IsNullOrEmpty(_profileNameH))
					return string.Empty;
				// The field holds a path relative to the profile search paths, while the property
				// exposes the absolute path. An unset name reads as an empty string.
				return ProfileLoader.GetAbsoluteProfilePath(_profileNameH);
			}
			set
			{
				// Null or empty clears the name. A path that cannot be made relative is ignored,
				// and the old name stays.
				if (string.IsNullOrEmpty(value))
				{
					_profileNameH = value;
					return;
				}
				var newPath = ProfileLoader.GetRelativeProfilePath(value);
				if (!string.IsNullOrEmpty(newPath))
					_profileNameH = newPath;
			}
		}

		/// <summary>	Gets or sets the horizontal lower profile name. </summary>
		public string ProfileFileHLower
		{
			get
			{
				if (string.IsNullOrEmpty(_profileNameHLower))
					return string.Empty;
				return ProfileLoader.GetAbsoluteProfilePath(_profileNameHLower);
			}
			set
			{
				if (string.IsNullOrEmpty(value))
				{
					_profileNameHLower = value;
					return;
				}
				var newPath = ProfileLoader.GetRelativeProfilePath(value);
				if (!string.IsNullOrEmpty(newPath))
					_profileNameHLower = newPath;
			}
		}

		/// <summary>	Gets or sets the v name of the profile. </summary>
		public string ProfileFileV
		{
			get
			{
				if (string.IsNullOrEmpty(_profileNameV))
					return string.Empty;
				return ProfileLoader.GetAbsoluteProfilePath(_profileNameV);
			}
			set
			{
				if (string.IsNullOrEmpty(value))
				{
					_profileNameV = value;
					return;
				}
				var newPath = ProfileLoader.GetRelativeProfilePath(value);
				if (!string.IsNullOrEmpty(newPath))
					_profileNameV = newPath;
			}
		}

		/// <summary>	Gets the horizontal profile data. </summary>
		public RoofMountingProfile ProfileDataH => _profileDataH;

		/// <summary>	Gets the lower horizontal profile data. </summary>
		public RoofMountingProfile ProfileDataHLower => _profileDataHLower;

		/// <summary>	Gets the vertical profile data. </summary>
		public RoofMountingProfile ProfileDataV => _profileDataV;

		/// <summary>	Gets the lower horizontal profile. </summary>
		public Profile2 ProfileHLower => _profileHebelLower;

		/// <summary>	Gets the horizontal profile. </summary>
		public Profile2 ProfileH => _profileHebel;

		/// <summary>	Gets the v profile. </summary>
		public Profile2 ProfileV => _profileGemini;

		/// <summary>	Gets the height of the horizontal profile. </summary>
		public double ProfileHeightH => _profileHeightH;

		/// <summary>	Gets the height of the lower horizontal profile. </summary>
		public double ProfileHeightHLower => _profileHeightHLower;

		/// <summary>	Gets the height of the v profile. </summary>
		public double ProfileHeightV => _profileHeightV;

		/// <summary>	Gets the width of the horizontal profile. </summary>
		public double ProfileWidthH => _profileWidthH;

		/// <summary>	Gets the width of the lower profile. </summary>
		public double ProfileWidthHLower => _profileWidthHLower;

		/// <summary>	Gets the width of the v profile. </summary>
		public double ProfileWidthV => _profileWidthV;

		/// <summary>	Gets or sets the name of the end clamp profile. </summary>
		public string EndClampFile
		{
			// The stored name is resolved through the 2D component search paths each time it is
			// read.
			get { return EvaFindInPath(_endClampNameH); }
			set
			{
				// A relative value is stored as given. An absolute one must exist on disk;
				// otherwise EvaGetPathToResources returns null and the old value is kept.
				if (Brivelin.PrilaZo.IO.PathListItem.IsRelativePath(value))
				{
					_endClampNameH = value;
					return;
				}
				var newPath = EvaGetPathToResources(value);
				if (!string.IsNullOrEmpty(newPath))
					_endClampNameH = newPath;
			}
		}

		/// <summary>	Gets or sets the name of the mid clamp profile. </summary>
		public string MidClampFile
		{
			get { return EvaFindInPath(_midClampNameH); }
			set
			{
				if (Brivelin.PrilaZo.IO.PathListItem.IsRelativePath(value))
				{
					_midClampNameH = value;
					return;
				}
				var newPath = EvaGetPathToResources(value);
				if (!string.IsNullOrEmpty(newPath))
					_midClampNameH = newPath;
			}
		}

		/// <summary>	Gets or sets the name of the edge clamp profile. </summary>
		public string RailClampFile
		{
			get { return EvaFindInPath(_edgeClampNameH); }
			set
			{
				if (Brivelin.PrilaZo.IO.PathListItem.IsRelativePath(value))
				{
					_edgeClampNameH = value;
					return;
				}
				var newPath = EvaGetPathToResources(value);
				if (!string.IsNullOrEmpty(newPath))
					_edgeClampNameH = newPath;
			}
		}

		/// <summary>	Gets or sets the name of the roof hook profile. </summary>
		public string RoofHookFile
		{
			get { return EvaFindInPath(_roofHookName); }
			set
			{
				if (Brivelin.PrilaZo.IO.PathListItem.IsRelativePath(value))
				{
					_roofHookName = value;
					return;
				}
				var newPath = EvaGetPathToResources(value);
				if (!string.IsNullOrEmpty(newPath))
					_roofHookName = newPath;
			}
		}

		/// <summary>	Gets or sets the name of the shim profile. </summary>
		public string ShimFile
		{
			get { return EvaFindInPath(_shimName); }
			set
			{
				if (Brivelin.PrilaZo.IO.PathListItem.IsRelativePath(value))
				{
					_shimName = value;
					return;
				}
				var newPath = EvaGetPathToResources(value);
				if (!string.IsNullOrEmpty(newPath))
					_shimName = newPath;
			}
		}

		/// <summary>	Gets or sets the end clamp offset. A null value is treated like the zero vector. </summary>
		public Vector3 EndClampOffset
		{
			get { return _endClampOffset; }
			set
			{
				// A non-null value is copied into the existing vector, so references held
				// elsewhere see the change. Null drops the vector, and later reads return null.
				if (value != null)
				{
					if (_endClampOffset == null)
						_endClampOffset = new Vector3(value);
					else
						_endClampOffset.CopyValuesFrom(value);
				}
				else
					_endClampOffset = value;
			}
		}

		/// <summary>	Gets or sets the mid clamp offset. A null value is treated like the zero vector. </summary>
		public Vector3 MidClampOffset
		{
			get { return _midClampOffset; }
			set
			{
				if (value != null)
				{
					if (_midClampOffset == null)
						_midClampOffset = new Vector3(value);
					else
						_midClampOffset.CopyValuesFrom(value);
				}
				else
					_midClampOffset = value;
			}
		}

		/// <summary>	Gets or sets the edge clamp offset. A null value is treated like the zero vector. </summary>
		public Vector3 RailClampOffset
		{
			get { return _edgeClampOffset; }
			set
			{
				if (value != null)
				{
					if (_edgeClampOffset == null)
						_edgeClampOffset = new Vector3(value);
					else
						_edgeClampOffset.CopyValuesFrom(value);
				}
				else
					_edgeClampOffset = value;
			}
		}

		/// <summary>	Gets or sets the roof hook offset. A null value is treated like the zero vector. </summary>
		public Vector3 RoofHookOffset
		{
			get { return _roofHookOffset; }
			set
			{
				if (value != null)
				{
					if (_roofHookOffset == null)
						_roofHookOffset = new Vector3(value);
					else
						_roofHookOffset.CopyValuesFrom(value);
				}
				else
					_roofHookOffset = value;
			}
		}

		/// <summary>	Gets or sets the profile offset h. A null value is treated like the zero vector. </summary>
		public Vector3 ProfileOffsetH
		{
			get { return _profileOffsetH; }
			set
			{
				if (value != null)
				{
					if (_profileOffsetH == null)
						_profileOffsetH = new Vector3(value);
					else
						_profileOffsetH.CopyValuesFrom(value);
				}
				else
					_profileOffsetH = value;
			}
		}

		/// <summary>	Gets or sets the profile offset v. A null value is treated like the zero vector. </summary>
		public Vector3 ProfileOffsetV
		{
			get { return _profileOffsetV; }
			set
			{
				if (value != null)
				{
					if (_profileOffsetV == null)
						_profileOffsetV = new Vector3(value);
					else
						_profileOffsetV.CopyValuesFrom(value);
				}
				else
					_profileOffsetV = value;
			}
		}

		/// <summary>	Gets or sets the shim offset. A null value is treated like the zero vector. </summary>
		public Vector3 ShimOffset
		{
			get { return _shimOffset; }
			set
			{
				if (value != null)
				{
					if (_shimOffset == null)
						_shimOffset = new Vector3(value);
					else
						_shimOffset.CopyValuesFrom(value);
				}
				else
					_shimOffset = value;
			}
		}


		/// <summary>	Gets or sets the distance ratio (horizontal) - not yet used. </summary>
		public double DistanceRatioHori { get { return _distanceRatioHori; } set { _distanceRatioHori = value; } }

		/// <summary>	Gets or sets the distance ratio (vertical) - not yet used. </summary>
		public double DistanceRatioVert { get { return _distancVert; } set { _distancVert = value; } }

		/// <summary>	Gets or sets the minimum horizontal extension. </summary>
		public double MinExtensionHori { get { return _minExtensionHori; } set { _minExtensionHori = value; } }

		/// <summary>	Gets or sets the minimum vertical extension. </summary>
		public double MinExtensionVert { get { return _minExtensionVert; } set { _minExtensionVert = value; } }

		/// <summary>	Gets or sets the horizontal extension. </summary>
		public double ExtensionHori { get { return _extensionHori; } set { _extensionHori = value; } }

		/// <summary>	Gets or sets the vertical extension. </summary>
		public double ExtensionVert { get { return _extensionVert; } set { _extensionVert = value; } }

		/// <summary>	Gets or sets the maximum anchor distance. </summary>
		public double MaxAnchorDistanceHori { get { return _maxAnchorDistanceHori; } set { _maxAnchorDistanceHori = value; } }

		/// <summary>	Gets or sets the maximum anchor distance. </summary>
		public double MaxAnchorDistanceVert { get { return _maxAnchorDistanceVert; } set { _maxAnchorDistanceVert = value; } }

		/// <summary>	Gets or sets the maximum anchor extension. </summary>
		public double MaxAnchorExtension { get { return _maxAnchorExtension; } set { _maxAnchorExtension = value; } }

		/// <summary>	Gets or sets the maximum horizontal extension. </summary>
		public double MaxExtensionHori { get { return _maxExtensionHori; } set { _maxExtensionHori = value; } }

		/// <summary>	Gets or sets the maximum vertical extension. </summary>
		public double MaxExtensionVert { get { return _maxExtensionVert; } set { _maxExtensionVert = value; } }

		/// <summary>	Gets or sets the height of the anchor over bottom side of profile. </summary>
		public double AnchorHeight { get { return _anchorHeight; } set { _anchorHeight = value; } }

		/// <summary>
		/// Gets or sets a value indicating whether the profile will not be rotated and mounted on the
		/// bottom side.
		/// </summary>
		public bool IsProfileHorizontalBottom { get { return !IsProfileHorizontalTop; } set { IsProfileHorizontalTop = !value; } }

		/// <summary>
		/// Gets or sets a value indicating whether the profile will be rotated so it is
		/// on top of the clamp.
		/// </summary>
		public bool IsProfileHorizontalTop
		{
			get
			{
				// The flag setters change only their own bit, so other layout flags survive a
				// toggle.
				return FlagSet.AllFlagsSet(_mountingFlags, SolarMountingFlags.ProfileHorizontalTop);
			}
			set
			{
				var flags = (int) _mountingFlags;
				if (value)
					FlagSet.SetFlag(ref flags, (int) SolarMountingFlags.ProfileHorizontalTop);
				else
					FlagSet.RemoveFlag(ref flags, (int) SolarMountingFlags.ProfileHorizontalTop);
				_mountingFlags = (SolarMountingFlags) flags;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the profile will not be rotated and mounted on the
		/// bottom side.
		/// </summary>
		public bool IsProfileVerticalBottom { get { return !IsProfileVerticalTop; } set { IsProfileVerticalTop = !value; } }

		/// <summary>
		/// Gets or sets a value indicating whether the profile will be rotated so it is
		/// on top of the clamp.
		/// </summary>
		public bool IsProfileVerticalTop
		{
			get
			{
				return FlagSet.AllFlagsSet(_mountingFlags, SolarMountingFlags.ProfileVerticalTop);
			}
			set
			{
				var flags = (int) _mountingFlags;
				if (value)
					FlagSet.SetFlag(ref flags, (int) SolarMountingFlags.ProfileVerticalTop);
				else
					FlagSet.RemoveFlag(ref flags, (int) SolarMountingFlags.ProfileVerticalTop);
				_mountingFlags = (SolarMountingFlags) flags;
			}
		}

		/// <summary>	Gets or sets a value indicating whether the is profile top aligned. </summary>
		public bool IsProfileTopAligned
		{
			get
			{
				return FlagSet.AllFlagsSet(_mountingFlags, SolarMountingFlags.ProfileTopAligned);
			}
			set
			{
				var flags = (int) _mountingFlags;
				if (value)
					FlagSet.SetFlag(ref flags, (int) SolarMountingFlags.ProfileTopAligned);
				else
					FlagSet.RemoveFlag(ref flags, (int) SolarMountingFlags.ProfileTopAligned);
				_mountingFlags = (SolarMountingFlags) flags;
			}
		}

		/// <summary>	Gets or sets a value indicating whether this system uses vertical axes for mounting. </summary>
		public bool IsMountedVertical
		{
			get
			{
				return FlagSet.AllFlagsSet(_mountingFlags, SolarMountingFlags.MountedOnVerticalAxes);
			}
			set
			{
				var flags = (int) _mountingFlags;
				if (value)
					FlagSet.SetFlag(ref flags, (int) SolarMountingFlags.MountedOnVerticalAxes);
				else
					FlagSet.RemoveFlag(ref flags, (int) SolarMountingFlags.MountedOnVerticalAxes);
				_mountingFlags = (SolarMountingFlags) flags;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether this system uses horizontal axes for mounting.
		/// </summary>
		public bool IsMountedHorizontal
		{
			get
			{
				return FlagSet.AllFlagsSet(_mountingFlags, SolarMountingFlags.MountedOnHorizontalAxes);
			}
			set
			{
				var flags = (int) _mountingFlags;
				if (value)
					FlagSet.SetFlag(ref flags, (int) SolarMountingFlags.MountedOnHorizontalAxes);
				else
					FlagSet.RemoveFlag(ref flags, (int) SolarMountingFlags.MountedOnHorizontalAxes);
				_mountingFlags = (SolarMountingFlags) flags;
			}
		}

		/// <summary>	Gets or sets a value indicating whether the with profiles. </summary>
		public bool WithProfiles
		{
			get
			{
				return FlagSet.AllFlagsSet(_mountingFlags, SolarMountingFlags.WithProfiles);
			}
			set
			{
				var flags = (int) _mountingFlags;
				if (value)
					FlagSet.SetFlag(ref flags, (int) SolarMountingFlags.WithProfiles);
				else
					FlagSet.RemoveFlag(ref flags, (int) SolarMountingFlags.WithProfiles);
				_mountingFlags = (SolarMountingFlags) flags;
			}
		}

		/// <summary>	Gets or sets a value indicating whether custom mounting is used. </summary>
		public bool IsMountedCustom
		{
			get
			{
				return FlagSet.AllFlagsSet(_mountingFlags, SolarMountingFlags.MountedCustom);
			}
			set
			{
				var flags = (int) _mountingFlags;
				if (value)
					FlagSet.SetFlag(ref flags, (int) SolarMountingFlags.MountedCustom);
				else
					FlagSet.RemoveFlag(ref flags, (int) SolarMountingFlags.MountedCustom);
				_mountingFlags = (SolarMountingFlags) flags;
			}
		}

		/// <summary>
		/// Gets or sets the custom flags, interpretation depends on the mounting plugin.
		/// </summary>
		public int CustomFlags
		{
			get
			{
				return _customFlags;
			}
			set
			{
				_customFlags = value;
			}
		}

		/// <summary>
		/// Gets or sets the custom parameters, interpretation depends on the mounting plugin.
		/// </summary>
		public double[] CustomParams
		{
			get
			{
				return _customParams;
			}
			set
			{
				_customParams = value;
			}
		}

		/// <summary>	Gets or sets the roof hook rotation around the z-axis. </summary>
		public double RoofHookRotation
		{
			get
			{
				return _roofHookRotation;
			}

			set
			{
				_roofHookRotation = value;
			}
		}
		#endregion

		#region ISerializableConfig Members

		/// <summary>	Reads from configuration category. </summary>
		/// <param name="configCategory">	The configuration category. </param>
		/// <returns>	true if it succeeds, false if it fails. </returns>
		public virtual bool ReadFromConfig(CyConfigCategory configCategory)
		{
			if (configCategory == null)
				return false;
			try
			{
				_name = configCategory.GetValue<string>("Name", string.Empty);
				_comment = configCategory.GetValue<string>("Comment", string.Empty);
				_maxAnchorDistanceHori = configCategory.GetValue<double>("MaxAnchorDistanceHori",
					defaultMaxAnchorDistance);
				_maxAnchorDistanceVert = configCategory.GetValue<double>("MaxAnchorDistanceVert",
					defaultMaxAnchorDistanceVert);
				_profileNameH = configCategory.GetValue<string>("ProfileFileH", string.Empty);
				_profileNameV = configCategory.GetValue<string>("ProfileFileV", string.Empty);
				_profileOffsetH = configCategory.GetValue<Vector3>("ProfileOffsetH", Vector3.zeroVector);
				_profileOffsetV = configCategory.GetValue<Vector3>("ProfileOffsetV", Vector3.zeroVector);
				_endClampNameH = configCategory.GetValue<string>("EndClampFile", string.Empty);
				_midClampNameH = configCategory.GetValue<string>("MidClampFile", string.Empty);
				_edgeClampNameH = configCategory.GetValue<string>("RailClampFile", string.Empty);
				_roofHookName = configCategory.GetValue<string>("RoofHookFile", string.Empty);
				_endClampOffset = configCategory.GetValue<Vector3>("EndClampOffset", Vector3.zeroVector);
				_midClampOffset = configCategory.GetValue<Vector3>("MidClampOffset", Vector3.zeroVector);
				_edgeClampOffset = configCategory.GetValue<Vector3>("RailClampOffset", Vector3.zeroVector);
				_roofHookOffset = configCategory.GetValue<Vector3>("RoofHookOffset", Vector3.zeroVector);
				_shimOffset = configCategory.GetValue<Vector3>("ShimOffset", Vector3.zeroVector);
				_distanceRatioHori = configCategory.GetValue<double>("DistanceRatioHori", defaultDistanceRatiohori);
				_distancVert = configCategory.GetValue<double>("DistanceRatioVert", defaultDistanceRatiovert);
				_minExtensionHori = configCategory.GetValue<double>("MinExtensionHori", defaultMinExtension);
				_minExtensionVert = configCategory.GetValue<double>("MinExtensionVert", defaultMinExtension);
				// The normal extension is not read from configuration. It always starts at the
				// minimum.
				_extensionHori = _minExtensionHori;
				_extensionVert = _minExtensionVert;
				// These repeat the reads above, with the same keys and defaults.
				_maxAnchorDistanceHori = configCategory.GetValue<double>("MaxAnchorDistanceHori",
					defaultMaxAnchorDistance);
				_maxAnchorDistanceVert = configCategory.GetValue<double>("MaxAnchorDistanceVert",
					defaultMaxAnchorDistanceVert);
				_maxAnchorExtension = configCategory.GetValue<double>("MaxAnchorExtension", defaultMaxAnchorExtension);
				_maxExtensionHori = configCategory.GetValue<double>("MaxExtensionHori", defaultMaxExtension);
				_maxExtensionVert = configCategory.GetValue<double>("MaxExtensionVert", defaultMaxExtension);
				_anchorHeight = configCategory.GetValue<double>("AnchorHeight", defaultAnchorHeight);
				// Flags are stored as a plain integer. Unknown bits pass through unchanged.
				_mountingFlags = (SolarMountingFlags) configCategory.GetValue<int>("MountingFlags",
					(int) defaultMountingFlags);
				_customFlags = configCategory.GetValue<int>("CustomFlags", defaultCustomFlags);

				// The shim file and hook rotation are not read here, so a system from
				// configuration keeps its constructor values for those.
				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
			return false;
		}
		#endregion

		#region Profile Methods

		/// <summary>	Update the profile data. Load profiles from the given paths. </summary>
		public void UpdateSystem()
		{
			#region Load Profiles

			var ioCategory = IOManager.IOCategories[AECCategoryType.Profiles];
			if (ioCategory == null || ioCategory.IORegister == null)
				return;

			// The dummy file name is used only to find the loader registered for the profile
			// extension. If there is no profile category or loader, the method returns and the
			// shapes and sizes stay as they were.
			var loader = ioCategory.IORegister.FindLoaderByExtension("test.profile") as ProfileLoader;
			if (loader == null)
				return;

			// The getters turn the stored relative names into absolute paths. A missing file
			// clears the shape rather than keeping the old one.
			var fileName = ProfileFileH;
			if (!string.IsNullOrEmpty(fileName) && File.Exists(fileName))
				_profileHebel = loader.Load(fileName) as Profile2;
			else
				_profileHebel = null;
			fileName = ProfileFileHLower;
			if (!string.IsNullOrEmpty(fileName) && File.Exists(fileName))
				_profileHebelLower = loader.Load(fileName) as Profile2;
			else
				_profileHebelLower = null;
			fileName = ProfileFileV;
			if (!string.IsNullOrEmpty(fileName) && File.Exists(fileName))
				_profileGemini = loader.Load(fileName) as Profile2;
			else
				_profileGemini = null;

			// Sizes are reset so that a missing file leaves zero height and width, not stale
			// values.
			_profileHeightH = 0;
			_profileHeightHLower = 0;
			_profileHeightV = 0;

			_profileWidthH = 0;
			_profileWidthHLower = 0;
			_profileWidthV = 0;
			if (_profileHebel != null)
			{
				var bbox = _profileHebel.GetBBox();
				_profileHeightH = bbox.Height;
				_profileWidthH = bbox.Width;
			}
			if (_profileHebelLower != null)
			{
				var bbox = _profileHebelLower.GetBBox();
				_profileHeightHLower = bbox.Height;
				_profileWidthHLower = bbox.Width;
			}
			if (_profileGemini != null)
			{
				var bbox = _profileGemini.GetBBox();
				_profileHeightV = bbox.Height;
				_profileWidthV = bbox.Width;
			}

			#endregion

			#region Load Profile Data
			// Profile data is rebuilt only when its identifier no longer matches the stored
			// relative name, ignoring case. This keeps data loaded by deserialization for as long
			// as the file name is unchanged.
			if (_profileDataH == null || string.Compare(_profileDataH.Identifier, _profileNameH, StringComparison.OrdinalIgnoreCase) != 0)
				_profileDataH = RoofMountingProfile.CreateMountingProfileData(_profileNameH);
			if (_profileDataHLower == null || string.Compare(_profileDataHLower.Identifier, _profileNameHLower, StringComparison.OrdinalIgnoreCase) != 0)
				_profileDataHLower = RoofMountingProfile.CreateMountingProfileData(_profileNameHLower);
			if (_profileDataV == null || string.Compare(_profileDataV.Identifier, _profileNameV, StringComparison.OrdinalIgnoreCase) != 0)
				_profileDataV = RoofMountingProfile.CreateMountingProfileData(_profileNameV);
			#endregion
		}

		/// <summary>
		/// Creates the solid of a mounting profile swept along the given axis.
		/// </summary>
		/// <param name="axis">			The axis of the profile.</param>
		/// <param name="panelDepth">	Depth of the panel.</param>
		/// <param name="vertical">		true if the profile is aligned to the vertical (2nd) rail; false if aligned to the 1st rail. </param>
		/// <returns>	The profile solid, or null if it can't be created. </returns>
		public Solid CreateProfileSolid(Line3 axis, double panelDepth, double parentDepthOffset,
		                                  bool vertical, bool lowerProfile = false)
		{
			if (axis == null || Util.NearZero(axis.Length))
				return null;
			// A lower profile needs both the upper and the lower horizontal shapes loaded. The
			// !vertical test still requires _profileHebel even when lowerProfile is true.
			if (vertical && _profileGemini == null || !vertical && _profileHebel == null || lowerProfile && _profileHebelLower == null)
				return null;
			var polyProfile = (vertical ? _profileGemini.GetPoly3(true) : lowerProfile ? _profileHebelLower.GetPoly3(true) : _profileHebel.GetPoly3(true));
			if (polyProfile == null || !polyProfile.IsValid)
				return null;
			// The horizontal offset is applied to any profile that is not vertical, including the
			// lower horizontal one. This happens before rotation, so the offset is given in the 2D
			// profile plane.
			if (vertical && _profileOffsetV != null)
				polyProfile.Translate(_profileOffsetV);
			else if (_profileOffsetH != null)
				polyProfile.Translate(_profileOffsetH);
			// This rotation stands the flat profile up into the XZ plane so it can be swept along
			// an axis. Horizontal rails get a further quarter turn about Z, so their cross-section
			// faces the other direction.
			polyProfile.Rotate(Vector3.zeroVector, Vector3.unitX, -Math.PI / 2);
			if (!vertical)
				polyProfile.Rotate(Vector3.zeroVector, Vector3.unitZ, Math.PI / 2);
			// The height is measured from the panel's centre plane. Example: panelDepth 0.04,
			// parentDepthOffset 0, anchorHeight 0.12 gives -0.02 + 0.12 = 0.10 before the
			// profile's own half height is added.
			var axisZ = -0.5 * panelDepth - parentDepthOffset + _anchorHeight;
			if (vertical)
			{
				// With the vertical rail on top, it sits above the horizontal rail. Its centre is
				// therefore the full horizontal height plus half its own height. Example: heights
				// 0.06 and 0.04 add 0.06 + 0.02 = 0.08.
				if (IsProfileVerticalTop)
					axisZ += _profileHeightH + 0.5 * _profileHeightV;
				else
					axisZ += 0.5 * _profileHeightV;
			}
			else
			{
				// This mirrors the vertical case: a top horizontal rail rests on the vertical
				// rail. Both cases use the lower profile's height when the lower profile is
				// requested.
				if (IsProfileHorizontalTop)
					axisZ += _profileHeightV + 0.5 * (lowerProfile ? _profileHeightHLower : _profileHeightH);
				else
					axisZ += 0.5 * (lowerProfile ? ProfileHeightHLower : ProfileHeightH);
			}
			// The axis is modified in place: the caller's Line3 ends up with both endpoints at the
			// computed height. Both z values are equal, so the sweep direction has no vertical
			// component.
			axis.p1.z = axisZ;
			axis.p2.z = axisZ;
			// The profile is moved to the start point only after the height is fixed. The sweep
			// vector p2 - p1 then sets the rail's length and direction.
			polyProfile.Translate(axis.p1);
			var solid = new Solid();
			solid.Sweep(polyProfile, axis.p2 - axis.p1, 0, 0, 0);
			return solid;
		}

		#endregion

		#region Object Overrides

		/// <summary>	Returns the name of the system. </summary>
		public override string ToString()
		{
			return _name;
		}

		/// <summary>	Compares identifier, name and file names, ignoring case. </summary>
		public override bool Equals(object obj)
		{
			// Only identifier, name and file names take part. Offsets, limits and flags are
			// ignored, so two systems that differ only in numbers compare equal.
			if (obj == null)
				return false;
			var other = obj as RoofMountingData;
			return other != null
			       && string.Compare(Identifier, other.Identifier, StringComparison.OrdinalIgnoreCase) == 0
			       && string.Compare(_name, other._name, StringComparison.OrdinalIgnoreCase) == 0
			       && string.Compare(_profileNameH, other._profileNameH, StringComparison.OrdinalIgnoreCase) == 0
			       && string.Compare(_profileNameV, other._profileNameV, StringComparison.OrdinalIgnoreCase) == 0
			       && string.Compare(_endClampNameH, other._endClampNameH, StringComparison.OrdinalIgnoreCase) == 0
			       && string.Compare(_midClampNameH, other._midClampNameH, StringComparison.OrdinalIgnoreCase) == 0
			       && string.Compare(_edgeClampNameH, other._edgeClampNameH, StringComparison.OrdinalIgnoreCase) == 0
			       && string.Compare(_shimName, other._shimName, StringComparison.OrdinalIgnoreCase) == 0
			       && string.Compare(_profileNameHLower, other._profileNameHLower, StringComparison.OrdinalIgnoreCase) == 0
			       && string.Compare(_roofHookName, other._roofHookName, StringComparison.OrdinalIgnoreCase) == 0;
		}

		/// <summary>	Combines the hash codes of identifier, name and file names. </summary>
		public override int GetHashCode()
		{
			// Each string's hash ignores case, like Equals. A null name contributes zero.
			return HashOf(Identifier) ^ HashOf(_name) ^ HashOf(_profileNameH) ^
			       HashOf(_profileNameV) ^ HashOf(_endClampNameH) ^ HashOf(_midClampNameH) ^
			       HashOf(_edgeClampNameH) ^ HashOf(_roofHookName) ^ HashOf(_shimName) ^
			       HashOf(_shimName) ^ HashOf(_profileNameHLower);
		}

		private static int HashOf(string value)
		{
			return value == null ? 0 : StringComparer.OrdinalIgnoreCase.GetHashCode(value);
		}

		#endregion

		#region Static Methods

		/// <summary>	Fills the combo box with the empty system and the systems of the solar configuration. </summary>
		/// <param name="comboBox">	The combo box. </param>
		public static void InitializeComboBox(UniqueObjectComboBox<string> comboBox)
		{
			try
			{
				if (comboBox == null || GlobalConfig.SolarConfig == null)
					return;
				comboBox.Items.Clear();
				// The empty system always comes first, so "no mounting" is selectable.
				comboBox.Items.Add(new RoofMountingData(true));
				var mountingCategory = GlobalConfig.SolarConfig.Categories["Mounting"];
				// If there is no mounting category, the built-in default system is added instead
				// of systems from configuration.
				if (mountingCategory == null)
				{
					comboBox.Items.Add(new RoofMountingData(false));
					return;
				}
				var systemsCategory = mountingCategory.Categories["Systems"];
				if (systemsCategory == null || systemsCategory.Categories.Count == 0)
					return;
				foreach (CyConfigCategory systemCategory in systemsCategory.Categories)
				{
					// Each subcategory's item name becomes the identifier. Systems that fail to
					// read are left out of the list.
					var mountingData = new RoofMountingData(systemCategory.ItemName);
					if (mountingData.ReadFromConfig(systemCategory))
						comboBox.Items.Add(mountingData);
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex);
			}
		}

		#endregion

		#region Implementation

		/// <summary>
		/// All offsets go through the property setters, which copy values into the destination's
		/// own vectors. Profile data objects are not copied.
		/// </summary>
		private void CopyValues(RoofMountingData dest)
		{
			if (dest == null)
				return;

			dest._name = _name;
			dest._comment = _comment;
			dest._profileNameH = _profileNameH;
			dest._profileNameV = _profileNameV;
			dest._endClampNameH = _endClampNameH;
			dest._midClampNameH = _midClampNameH;
			dest._edgeClampNameH = _edgeClampNameH;
			dest._roofHookName = _roofHookName;
			dest._shimName = _shimName;
			dest.ProfileOffsetH = _profileOffsetH;
			dest.ProfileOffsetV = _profileOffsetV;
			dest.EndClampOffset = _endClampOffset;
			dest.MidClampOffset = _midClampOffset;
			dest.RailClampOffset = _edgeClampOffset;
			dest.RoofHookOffset = _roofHookOffset;
			dest.ShimOffset = _shimOffset;
			dest._distanceRatioHori = _distanceRatioHori;
			dest._distancVert = _distancVert;
			dest._minExtensionHori = _minExtensionHori;
			dest._minExtensionVert = _minExtensionVert;
			dest._extensionHori = _extensionHori;
			dest._extensionVert = _extensionVert;
			dest._maxAnchorDistanceHori = _maxAnchorDistanceHori;
			dest._maxAnchorDistanceVert = _maxAnchorDistanceVert;
			dest._maxAnchorExtension = _maxAnchorExtension;
			dest._maxExtensionHori = _maxExtensionHori;
			dest._maxExtensionVert = _maxExtensionVert;
			dest._anchorHeight = _anchorHeight;
			dest._mountingFlags = _mountingFlags;
			dest._customFlags = _customFlags;
			// An existing array of the same length is overwritten in place. In every other case a
			// new clone is assigned, so the two objects never share one array.
			if (_customParams != null)
			{
				if (dest._customParams != null)
				{
					if (dest._customParams.Length == _customParams.Length)
					{
						for (int i = 0; i < _customParams.Length; ++i)
							dest._customParams[i] = _customParams[i];
					} else
						dest._customParams = (double[]) _customParams.Clone();
				}
				else
					dest._customParams = (double[]) _customParams.Clone();
			}
			else
				dest._customParams = null;

			// A profile shape that already exists is updated in place, so the destination keeps
			// its own instance.
			if (_profileHebel != null)
			{
				if (dest._profileHebel != null)
					dest._profileHebel.CopyValuesFrom(_profileHebel);
				else
					dest._profileHebel = new Profile2(_profileHebel);
			}
			else
				dest._profileHebel = null;

			if (_profileHebelLower != null)
			{
				if (dest._profileHebelLower != null)
					dest._profileHebelLower.CopyValuesFrom(_profileHebelLower);
				else
					dest._profileHebelLower = new Profile2(_profileHebelLower);
			}
			else
				dest._profileHebelLower = null;

			if (_profileGemini != null)
			{
				if (dest._profileGemini != null)
					dest._profileGemini.CopyValuesFrom(_profileGemini);
				else
					dest._profileGemini = new Profile2(_profileGemini);
			}
			else
				dest._profileGemini = null;
			dest._profileHeightH = _profileHeightH;
			dest._profileWidthV = _profileWidthV;
			dest._profileHeightV = _profileHeightV;
			dest._roofHookRotation = _roofHookRotation;
			dest._profileWidthH = _profileWidthH;
			dest._profileWidthHLower = _profileWidthHLower;
			dest._profileHeightHLower = _profileHeightHLower;
			dest._profileNameHLower = _profileNameHLower;
		}

		private static string EvaFindInPath(string filePath)
		{
			var ioReg = IOManager.IORegistry[CyFileType.Component2D];
			// Without a registry for 2D components, the stored name is returned unchanged.
			return ioReg != null ? ioReg.DefaultPaths.GetAbsolutePath(filePath) : filePath;
		}

		private static string EvaGetPathToResources(string filePath)
		{
			if (string.IsNullOrEmpty(filePath))
				return null;
			string myPath = null;
			// Only an existing file is converted. If it cannot be made relative, the absolute path
			// is kept. A missing file gives null.
			if (File.Exists(filePath))
			{
				var ioReg = IOManager.IORegistry[CyFileType.Component2D];
				if (ioReg != null)
				{
					myPath = ioReg.DefaultPaths.GetRelativePath(filePath);
					if (myPath == null)
						myPath = filePath;
				}
				else
					myPath = filePath;
			}
			return myPath;
		}

		#endregion
	}
}
