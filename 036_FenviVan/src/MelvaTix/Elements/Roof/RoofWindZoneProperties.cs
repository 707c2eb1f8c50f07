/*
 * Stores the settings of a roof wind zone area: an automatic flag, effect widths and widths for
 * the 0 and 90 variants, a maximum height, and an optional local coordinate polygon. Values travel
 * through the copy constructor, the dialog copy methods and binary serialization, all of which use
 * the same field set or matching keys. Default materials are rebuilt as one material per wind zone
 * area type. GetEffWidth turns an axis index into a scaled effect width.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.Elements.Common;

namespace FenviVan.MelvaTix.Elements.Roof
{
	#region Class RoofWindZoneProperties

	/// <summary>
	/// Properties class of a wind zone area on a roof
	/// </summary>
	[Serializable]
	public class RoofWindZoneProperties : RoofSurfaceProperties, ICyDialogPageProvider
	{
		#region Attributes

		private bool automatic = true;

		private double effectWidth_0 = 10.0;
		private double effectWidth_90 = 10.0;
		private double width_0 = 10.0;
		private double width_90 = 10.0;

		private double maxH = 0.0;

		private Poly2 localCoordSys = null;

		#endregion Attributes

		#region Construction

		/// <summary>
		/// Constructor that uses default values
		/// </summary>
		/// <param name="baseObjectType">Type of object these properties belong to</param>
		/// <param name="subType">Type of object these properties belong to</param>
		public RoofWindZoneProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{ }

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="source">Source properties object</param>
		public RoofWindZoneProperties(RoofWindZoneProperties source)
			: base(source)
		{
			CopyAttributes(this, source);
		}

		/// <summary>
		/// Deserializing constructor
		/// </summary>
		/// <param name="info">Serialization info</param>
		/// <param name="context">Streaming context</param>
		protected RoofWindZoneProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// The reads run in order inside one try block. A missing key throws, and the catch
			// skips the remaining reads, so later fields keep their initializer values. For
			// example, if effectWidth_0 is absent, automatic and maxH are still read, but both
			// effect widths and both widths stay 10.0 and localCoordSys stays null.
			try
			{
				this.automatic = (bool)info.GetValue("automatic", typeof(bool));
				this.maxH = (double)info.GetValue("maxH", typeof(double));
				this.effectWidth_0 = (double)info.GetValue("effectWidth_0", typeof(double));
				this.effectWidth_90 = (double)info.GetValue("effectWidth_90", typeof(double));
				this.width_0 = (double)info.GetValue("width_0", typeof(double));
				this.width_90 = (double)info.GetValue("width_90", typeof(double));
				this.localCoordSys = (Poly2)info.GetValue("localCoordSys", typeof(Poly2));
			}
			catch
			{ }
		}

		#endregion Construction

		public bool Automatic
		{
			get { return automatic; }
			set { automatic = value; }
		}

		public double EffectWidth_0
		{
			get { return effectWidth_0; }
			set { effectWidth_0 = value; }
		}

		public double EffectWidth_90
		{
			get { return effectWidth_90; }
			set { effectWidth_90 = value; }
		}

		public double Width_0
		{
			get { return width_0; }
			set { width_0 = value; }
		}

		public double Width_90
		{
			get { return width_90; }
			set { width_90 = value; }
		}

		public double MaxH
		{
			get { return maxH; }
			set { maxH = value; }
		}

		public Poly2 LocalCoordSys
		{
			get { return localCoordSys; }
			set { localCoordSys = value; }
		}

		#region Interface ICloneable

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			else if (object.ReferenceEquals(destination, this))
			{
				return;
			}

			// The type check comes before the base copy, so a wrong destination type throws before
			// this method changes anything.
			RoofWindZoneProperties dest = destination as RoofWindZoneProperties;
			if (dest == null)
			{
				throw new BaseArgumentException(
					"Parameter has not type 'RoofWindZoneProperties'.",
					"destination");
			}

			base.CopyValuesTo(destination);

			CopyAttributes(dest, this);
		}

		public override void CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			else if (object.ReferenceEquals(source, this))
			{
				return;
			}

			RoofWindZoneProperties src = source as RoofWindZoneProperties;
			if (src == null)
			{
				throw new BaseArgumentException(
					"Parameter has not type 'RoofWindZoneProperties'.",
					"source");
			}

			base.CopyValuesFrom(source);

			CopyAttributes(this, src);
		}

		#endregion Interface ICloneable

		#region Private methods

		private static void CopyAttributes(RoofWindZoneProperties destination, RoofWindZoneProperties source)
		{
			destination.automatic = source.automatic;
			destination.maxH = source.maxH;
			destination.effectWidth_0 = source.effectWidth_0;
			destination.effectWidth_90 = source.effectWidth_90;
			destination.width_0 = source.width_0;
			destination.width_90 = source.width_90;

			// The destination gets a new Poly2 built from the source's polygon rather than the
			// same reference. A null source polygon leaves the destination null.
			destination.localCoordSys = null;
			if (source.localCoordSys != null)
			{
				destination.localCoordSys = new Poly2(source.localCoordSys);
			}
		}

		#endregion Private methods

		#region Public methods

		public override object Clone()
		{
			return new RoofWindZoneProperties(this);
		}

		#region Serialization

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("automatic", this.automatic);
			info.AddValue("maxH", this.maxH);
			info.AddValue("effectWidth_0", this.effectWidth_0);
			info.AddValue("effectWidth_90", this.effectWidth_90);
			info.AddValue("width_0", this.width_0);
			info.AddValue("width_90", this.width_90);
			info.AddValue("localCoordSys", this.localCoordSys);
		}

		#endregion Serialization

		#region Methods of base class AECProperties

		public override void CreateDefaultMaterials()
		{
			// Existing materials release their visualization materials and are removed first, so
			// calling this again replaces the list instead of appending to it.
			if (materials.Count > 0)
			{
				materials.DisposeVisuMaterials();
				materials.Clear();
			}

			// Creates one material per eAreaType value, in the ascending value order that
			// Enum.GetValues returns. Each name is the value's name appended to the fixed prefix,
			// so a material's list index follows that enum order.
			foreach (RoofWindZoneElement.eAreaType areaType in Enum.GetValues(typeof(RoofWindZoneElement.eAreaType)))
			{
				string matName = string.Format("aecMatRoofWind{0}", areaType);
				AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial(matName, false, true);
				this.materials.Add(mat);
			}
		}

		#endregion Methods of base class AECProperties

		#endregion Public methods

		#region Internal methods

		/// <summary>
		/// Indices 1 and 3 map to effectWidth_0 and index 4 maps to effectWidth_90, each divided by
		/// 10; any other index gives 0. With the default of 10.0, index 1 returns 1.0 and index 2
		/// returns 0.0.
		/// </summary>
		internal double GetEffWidth(int translationsAxisIndex)
		{
			switch (translationsAxisIndex)
			{
				case 1:
				case 3:
					return effectWidth_0 / 10;
				case 4:
					return effectWidth_90 / 10;
				default:
					return 0.0;
			}
		}

		#endregion Internal methods
	}

	#endregion Class RoofWindZoneProperties
}
