using System;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters;

using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
	/// <summary>
	/// The mounting system geometry is a parametric description of a simple aluminium 
	/// mounting system. This mounting system is a T-shaped profile with an additional lie down bar. 
	/// Normally it is assumed that the roof hooks directly connect with the horizontal rails 
	/// above the roof cladding. The mounting profile is therefore raised by a certain height
	/// above the roof. This is called "MinExtensionVert", the minimum raise or rise.
	/// 
	/// The roof hook is a perpendicular profile that can be tuned forwards or backwards
	/// within certian ranges called "MinExtensionHori" and "MaxExtensionHori".
	/// 
	/// In some cases it is allowed to raise the mounting profile a little bit higher
	/// than the default value. The maximum is linked to the distance between the anchors
	/// which is supposed to be not higher than e.g. 1 meter per mounting rail. This value
	/// for maximum is crucial and it can be modified within these properties.
	/// 
	/// The distance between endpoint (9) and foot (8) is variable and it is in a certain
	/// ratio to the distance between the anchors of the plant. This ratio is crucial and
	/// based on practical experience. This ratio can be modified
	/// within these properties.
	/// 
	///	An extension is an optional extension at the ends of a system. Optional means,
	/// that it is allowed that one extension can be omitted. For example, the left extension 
	/// can be omitted if there is not enough space at the left. In such a case the function of 
	/// the priority left/right or top/bottom can be ignored also. The actual layout result will show 
	/// which extension is really used.
	///	If however, allowing extension is not possible at any side at all, thiss must 
	///	specified by parameters as MaxExtensionHori = 0 and MaxExtensionVert = 0.
	///
	/// Overview of the gemoetrie datastructure.
	///                                                               0
	///   side view                                                   |   
	///                                                               1
	///                                                               |   -
	///                                                               |   |
	///                                                               |   |
	///                                                               |   | MinExtensionVert
	///                                                               |   |
	///                                                               |   |
	///                                                               |   - - -- - 
	///                                                               |           |
	///                                                     2         |   MER     |
	///   MinExtensionVert -- --------------------------------------- |           |
	///                      | 3                                     |           |
	///                      |                                       |  *        |
	///                      |                                       |           |
	///                      |                                       |           |
	///                      |                                       |  *        |
	///                      |                                       |           |  MaxExtensionHori
	///                      |                                       | <mou      |
	///                      |                                       |     nti   |
	///                      |                                       |         n |
	///                      |                                       |           |
	///                      |                                       |  *        |
	///                      |                                       |           |
	///                      |                                       |           |
	///                      |                                       | 7         |
	///                    - - 5                                5 ------ ------- -
	///                    | |                                 |
	///  MinExtensionHori | |                                 | MinExtensionHori
	///                    |                                   |
	///                  4 - - - - - - - - - -                 | 
	///                                        |               |
	///                                        |               |             y
	///                                        |               |             |
	///                                        |               |             |
	///                                        6               8  9          |
	///                                   raise-> /                          |
	///                                          -------------------- ----- 11----------------
	///                                         |                            |  |<th|>
	///                 nt <------------------->|<--------rail distance----->| x-
	///            <pla                                  ----
	/// front view                                         | 10
	///                                              device|
	///  legend:                                       ----
	///
	///  MER = MaxExtensionHori & MaxExtensionVert
	///  mounted = smallest extension of module needed due to it's smallest spacing between 
	///  electrical contact points. Unfortunately the size of the module is restricted, that's
	///  why sometimes horizontal short cells or square cells are used with panels. Then an
	///  horizontal extension is necessary, otherwise the raise must increase
	/// </summary>
	[Serializable]
	[ClassVersion(100)]
	public class MountingSystemGeometry: ICloneable, ICopyable<MountingSystemGeometry>, ISerializable, ICyDialogDefaultsProvider
	{
		#region Constructors
		/// <summary>
		/// These start values must match the defaults used in ReadDefaults and the Default
		/// constants, or a new geometry and one read from an empty configuration will differ.
		/// </summary>
		public MountingSystemGeometry()
		{
			railDistanceRatio	= 0.5;
			minExtensionHori	= 0.05;
			minExtensionVert	= 0.05;
			maxExtensionHori	= 0.3;
			maxExtensionVert	= 0.3;
			maxAnchorDistHori	= 1.0;
			maxAnchorDistVert	= 1.0;
			anchorMountingHeight= 0.10;
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		public MountingSystemGeometry(MountingSystemGeometry source)
		{
			// All fields are value types, so copying them gives a fully independent instance.
			source.CopyBaseTo(this);
		}

		/// <summary>
		/// Special constructor for (de-)serialization.
		/// </summary>
		public MountingSystemGeometry(SerializationInfo info, StreamingContext context)
		{
			// A missing or mistyped entry stops the reading at that point; fields after it keep
			// zero, and the error is only logged, never rethrown.
			try 
			{
				// The entry names must match GetObjectData and CopyBaseTo; renaming one breaks
				// reading stored documents.
				railDistanceRatio	= info.GetDouble("RailDistanceRatio");
				minExtensionHori	= info.GetDouble("MinExtensionHori");
				minExtensionVert	= info.GetDouble("MinExtensionVert");
				maxExtensionHori	= info.GetDouble("MaxExtensionHori");
				maxExtensionVert	= info.GetDouble("MaxExtensionVert");
				maxAnchorDistHori	= info.GetDouble("MaxAnchorDistanceHori");
				maxAnchorDistVert	= info.GetDouble("MaxAnchorDistanceVert");
				anchorMountingHeight= info.GetDouble("AnchorMountingHeight");
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
			}
		}
		#endregion

		#region ICloneable Implementation
		/// <summary>
		/// Implements the ICloneable interface.
		/// </summary>
		public object Clone()
		{
			return new MountingSystemGeometry(this);
		}
		#endregion

		#region ICopyable Implementation
		/// <summary>
		/// Implements the ICopyable generic interface.
		/// </summary>
		public virtual void CopyValuesTo(MountingSystemGeometry destination)
		{
			// Copying onto itself is a no-op, so the call cannot overwrite values with themselves
			// halfway through.
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			else if (destination == this)
				return;

			CopyBaseTo(destination);
		}

		/// <summary>
		/// Implements the ICopyable generic interface.
		/// </summary>
		public virtual void CopyValuesFrom(MountingSystemGeometry source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			else if (source == this)
				return;

			// Routed through CopyValuesTo so a subclass override of it also applies when copying
			// from a source.
			source.CopyValuesTo(this);
		}
		#endregion

		#region ISerializable Implementation
		/// <summary>
		/// Serializable required method.
		/// </summary>
		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("RailDistanceRatio", railDistanceRatio);
			info.AddValue("MinExtensionHori", minExtensionHori);
			info.AddValue("MinExtensionVert", minExtensionVert);
			info.AddValue("MaxExtensionHori", maxExtensionHori);
			info.AddValue("MaxExtensionVert", maxExtensionVert);
			info.AddValue("MaxAnchorDistanceHori", maxAnchorDistHori);
			info.AddValue("MaxAnchorDistanceVert", maxAnchorDistVert);
			info.AddValue("AnchorMountingHeight",anchorMountingHeight);
		}
		#endregion

		#region ICyDialogDefaultsProvider Implementation
		/// <summary>
		/// Called to read the default config values.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory config = eventArgs.ConfigCategory;
			if (config == null)
				return false;

			// The second argument is the value used when the configuration has no entry, matching
			// the constructor defaults.
			railDistanceRatio	= config.GetValue<double>("RailDistanceRatio", 0.5);
			minExtensionHori	= config.GetValue<double>("MinExtensionHori", 0.05);
			minExtensionVert	= config.GetValue<double>("MinExtensionVert", 0.05);
			maxExtensionHori	= config.GetValue<double>("MaxExtensionHori", 0.3);
			maxExtensionVert	= config.GetValue<double>("MaxExtensionVert", 0.3);
			maxAnchorDistHori	= config.GetValue<double>("MaxAnchorDistanceHori", 1.0);
			maxAnchorDistVert	= config.GetValue<double>("MaxAnchorDistanceVert", 1.0);
			anchorMountingHeight= config.GetValue<double>("AnchorMountingHeight", 0.10);
			return true;
		}

		/// <summary>
		/// Called to write the default config value.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory config = eventArgs.ConfigCategory;
			if (config == null)
				return false;

			config.SetValue("RailDistanceRatio", railDistanceRatio);
			config.SetValue("MinExtensionHori", minExtensionHori);
			config.SetValue("MinExtensionVert", minExtensionVert);
			config.SetValue("MaxExtensionHori", maxExtensionHori);
			config.SetValue("MaxExtensionVert", maxExtensionVert);
			config.SetValue("MaxAnchorDistanceHori", maxAnchorDistHori);
			config.SetValue("MaxAnchorDistanceVert", maxAnchorDistVert);
			config.SetValue("AnchorMountingHeight", anchorMountingHeight);
			// The result tells whether the configuration could be saved, not only whether the
			// values were set.
			return config.Configuration.PersistChanges();
		}
		#endregion

		#region Properties
		public double RailDistanceRatio
		{
			get { return railDistanceRatio; }
			set { railDistanceRatio = value; }
		}

		public double MinExtensionHori
		{
			get { return minExtensionHori; }
			set { minExtensionHori = value; }
		}

		public double MinExtensionVert
		{
			get { return minExtensionVert; }
			set { minExtensionVert = value; }
		}

		public double MaxExtensionHori
		{
			get { return maxExtensionHori; }
			set { maxExtensionHori = value; }
		}

		public double MaxExtensionVert
		{
			get { return maxExtensionVert; }
			set { maxExtensionVert = value; }
		}

		public double MaxAnchorDistanceHori
		{
			get { return maxAnchorDistHori; }
			set { maxAnchorDistHori = value; }
		}

		public double MaxAnchorDistanceVert
		{
			get { return maxAnchorDistVert; }
			set { maxAnchorDistVert = value; }
		}

		public double AnchorMountingHeight
		{
			get { return anchorMountingHeight; }
			set { anchorMountingHeight = value; }
		}
		#endregion

		#region Implementation
		/// <summary>
		/// A null destination is ignored silently here; the public copy methods check for null
		/// before calling.
		/// </summary>
		private void CopyBaseTo(MountingSystemGeometry destination)
		{
			if (destination == null)
				return;

			destination.railDistanceRatio	= railDistanceRatio;
			destination.minExtensionHori	= minExtensionHori;
			destination.minExtensionVert	= minExtensionVert;
			destination.maxExtensionHori	= maxExtensionHori;
			destination.maxExtensionVert	= maxExtensionVert;
			destination.maxAnchorDistHori	= maxAnchorDistHori;
			destination.maxAnchorDistVert	= maxAnchorDistVert;
			destination.anchorMountingHeight= anchorMountingHeight;
		}
		#endregion

		#region Private Members
		/// <summary>
		/// A ratio, e.g. 0.5 with anchors 1.0 apart puts the side handle 0.5 from the anchor.
		/// </summary>
		private double railDistanceRatio;		// horizontal ratio from the distance between the anchors to the handle at the side 
		private double minExtensionHori;		// horizontal distance between the mounting profile ends and the anchors
		private double minExtensionVert;		// vertical distance between the mounting profile and the anchors
		private double maxExtensionHori;		// maximum possible horizontal distance between the mounting profile ends and the anchors
		private double maxExtensionVert;		// maximum possible vertical distance between the mounting profile ends and the anchors
		private double maxAnchorDistHori;		// maximum horizontal distance between the anchors
		private double maxAnchorDistVert;		// maximum vertical distance between the anchors
		private double anchorMountingHeight;	// height above roof plane for the mounting

		const int classVersion = 100;

		// default values
		const double railDistanceRatioDefault	= 0.5;
		const double minExtensionHoriDefault	= 0.05;
		const double minExtensionVertDefault	= 0.05;
		const double maxExtensionHoriDefault	= 0.3;
		const double maxExtensionVertDefault	= 0.3;
		const double maxAnchorDistHoriDefault	= 1.0;
		const double maxAnchorDistVertDefault	= 1.0;
		const double anchorMountingHeightDefault= 0.10;
		#endregion
	}
}
