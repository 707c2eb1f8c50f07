using System;
using System.Runtime.Serialization;

using Brivelin.CyMath.Geo2D;
using Brivelin.PrilaZo;
using Brivelin.CyAEC.Elements.RoofPanels;

namespace Brivelin.CyAEC.Elements
{
	/// <summary>
	/// A solar panel's contour.
	/// Coordinates are in meters.
	/// </summary>
	[Serializable]
	public class BaseRoofPanelContour : Path2
	{
		/// <summary>
		/// The version of the chunk.
		/// </summary>
		private int version;

		/// <summary>
		/// The roof panel position type property's value.
		/// </summary>
		private BaseRoofPanelProperties.RoofPanelPositionType positionType;

		/// <summary>
		/// The roof panel type property's value.
		/// </summary>
		private BaseRoofPanelProperties.RoofPanelType panelType;

		/// <summary>
		/// The peak power property's value.
		/// </summary>
		private double peakPower;

		/// <summary>
		/// Current chunk version.
		/// </summary>
		private const int currentVersion = 1;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public BaseRoofPanelContour()
		{
			// New contours start at the current chunk version as an on cladding solar module with
			// no peak power.
			version = currentVersion;
			positionType = BaseRoofPanelProperties.RoofPanelPositionType.OnCladding;

			panelType = BaseRoofPanelProperties.RoofPanelType.SolarModule;
			peakPower = 0.0;
		}

		/// <summary>
		/// Copy constructor (used for undo and clone operations).
		/// </summary>
		/// <param name="source">The object to copy from.</param>
		public BaseRoofPanelContour(BaseRoofPanelContour source)
			: base(source)
		{
			// source is already passed to the base copy constructor before this check runs.
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

			version = currentVersion;
			positionType = source.positionType;

			panelType = source.panelType;
			peakPower = source.peakPower;
		}

		/// <summary>
		/// Serialization constructor.
		/// </summary>
		/// <param name="info">The SerializationInfo that provides access to the serialized data.</param>
		/// <param name="context">The StreamingContext.</param>
		protected BaseRoofPanelContour(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Version and position type are read for every version; data without them cannot be
			// loaded.
			version = info.GetInt32("Version");
			positionType = (BaseRoofPanelProperties.RoofPanelPositionType)info.GetInt32("PositionType");

			// Defaults stand whenever the panel type and peak power are missing, as in data
			// written before version 1.
			panelType = BaseRoofPanelProperties.RoofPanelType.SolarModule;
			peakPower = 0.0;

			// A read failure is logged and the defaults kept, so a damaged entry does not stop the
			// whole file from loading.
			try
			{
				if (version >= 1)
				{
					panelType = (BaseRoofPanelProperties.RoofPanelType)info.GetInt32("PanelType");
					peakPower = info.GetDouble("PeakPower");
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		#region Properties

		/// <summary>
		/// The roof panel position type property's value.
		/// </summary>
		public BaseRoofPanelProperties.RoofPanelPositionType PositionType
		{
			get { return positionType; }
			set { positionType = value; }
		}


		/// <summary>
		/// The roof panel type property's value.
		/// </summary>
		public BaseRoofPanelProperties.RoofPanelType PanelType
		{
			get { return panelType; }
			set { panelType = value; }
		}

		/// <summary>
		/// The peak power property's value.
		/// </summary>
		public double PeakPower
		{
			get { return peakPower; }
			set { peakPower = value; }
		}

		#endregion

		#region Overridden methods

		/// <summary>
		/// Creates a copy of the this object.
		/// </summary>
		/// <returns>A clone of this object.</returns>
		public override object Clone()
		{
			return new BaseRoofPanelContour(this);
		}

		/// <summary>
		/// Serializes the object.
		/// </summary>
		/// <param name="info">The SerializationInfo that holds the serialized object data about the exception being thrown.</param>
		/// <param name="context">The StreamingContext that contains contextual information about the source or destination.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Always written as the current version, so a contour loaded from older data is saved
			// in the new format with every field.
			version = currentVersion;

			base.GetObjectData(info, context);

			info.AddValue("Version", version);
			info.AddValue("PositionType", (int)positionType);
			info.AddValue("PanelType", (int)panelType);
			info.AddValue("PeakPower", peakPower);
		}		

		#endregion
	}
}
