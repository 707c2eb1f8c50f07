/*
 * Stores a building's base level, its name and whether it is clipped against the terrain. These
 * settings are saved with the document, copied between property objects, and read from or written
 * to a configuration category as defaults. The same keys, "BaseLevel" and "clipBuildings", are
 * used both in the stream and in the configuration. AddDialogPages attaches the
 * BuildingPropertiesPage, which edits the name and the clip flag.
 */
using System;
using System.Xml.Xsl;
using System.Text;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

using Torvolio.CyCore;

namespace Torvolio.CaltaRa.Model
{
	[Serializable]
	[ClassVersionAttribute(10)]
	public class BuildingProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
        /// <summary>
        /// Shared instance built with the parameterless constructor.
        /// </summary>
        public static BuildingProperties Empty = new BuildingProperties();

        /// <summary>
        /// Base level 0; the clip flag keeps its field default of true.
        /// </summary>
        public BuildingProperties() : base(typeof(BBuilding), 0)
        {
            this.baseLevel = 0;
        }

        public BuildingProperties(BuildingProperties source) : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source", "Trying to initialize a 'BuildingProperties' object using a null reference.");
            this.CopyValuesFrom(source);
        }

        // serialization constructor
        protected BuildingProperties(SerializationInfo b, StreamingContext c)
            : base(b, c)
        {
            // Any failure while reading is swallowed, so the fields keep their defaults: base
            // level 0 and clipping on. The clip flag is read only from data of layout version 10
            // or later, so older files keep clipping enabled.
            try
            {
                this.baseLevel = (double)b.GetValue("BaseLevel", typeof(double));

                if (this.DataVersion >= 10)
                    this.clipAgainstTerrain = b.GetBoolean("clipBuildings");
            }
            catch
            { }
        }

		#region Members

		public double BaseLevel
        {
			set { baseLevel = value; }
			get { return baseLevel; }
		}

        public bool ClipAgainstTerrain
        {
            set { clipAgainstTerrain = value; }
            get { return clipAgainstTerrain; }
        }

		#endregion

		#region Variables

		private double baseLevel;
        private const int ClipAgainstTerrainSwitchVersion = 10;
        private bool clipAgainstTerrain = true;

		#endregion

		#region Implementation

		#region ICyDialogData Implementation

        /// <summary>
        /// Copies the name, base level and clip flag. Copying onto itself is a no-op, and any
        /// destination that is not a BuildingProperties is rejected.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null && destination == null)
                throw new Torvolio.PrilaZo.BaseArgumentNullException("destination");

            if (destination == this)
                return;

            BuildingProperties buildingProperties = destination as BuildingProperties;

            if (!(destination is BuildingProperties))
                throw new Torvolio.PrilaZo.BaseArgumentException("Parameter 'destination' is not of type 'BuildingProperties'.");

            buildingProperties.ObjectName = base.objectName;
            buildingProperties.BaseLevel = this.baseLevel;
            buildingProperties.clipAgainstTerrain = this.clipAgainstTerrain;
        }

        #endregion

		#region ICyDialogPageProvider Implementation

		/// <summary>
		/// AddDialogPages.
		/// </summary>
		/// <param name="args">CyDialogPageArgs.</param>
		/// <returns>True or False.</returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            // check arguments
            if ((args == null))
                return false;

            // The page reads and writes this object directly through its data reference.
            BuildingPropertiesPage storeysPage = new BuildingPropertiesPage();
            storeysPage.Text = ResourceHelper.GetString("strDefaultBuildingName");
            storeysPage.SetDataReference(this);
            storeysPage.ListImage = ResourceHelper.LoadBitmap("Building_32x32.bmp");

            // The page is nested under the parent node when there is one, otherwise added at the
            // top level of the container.
            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(storeysPage);
            else
                args.PageContainer.PageNodes.Add(storeysPage);
            return true;
        }

		/// <summary>
		/// A category that lacks a key falls back to base level 0 and clipping on, the same as the
		/// constructor defaults. Returns false only when there is no category.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;

			if (category == null)
				return false;

			baseLevel = category.GetValue <double>("BaseLevel",0);
            this.clipAgainstTerrain = category.GetValue<bool>("clipBuildings", true);

			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category == null)
				return false;

			category.SetValue ("BaseLevel", baseLevel);
			category.SetValue ("clipBuildings", this.clipAgainstTerrain);
			// The result reports whether the configuration managed to persist the change.
			return category.Configuration.PersistChanges ();
		}

		#endregion

		#region ICloneable Implementation

		public override object Clone()
		{
			return new BuildingProperties(this);
		}

		#endregion

		#region ISerializable Implementation

		/// <summary>
		/// The version is set before the base call; the deserializing constructor reads
		/// clipBuildings only when DataVersion is at least 10.
		/// </summary>
		public override void GetObjectData (
			SerializationInfo info,
			StreamingContext context )
		{
            // store actual data layout version:
            DataVersion = 10;

			base.GetObjectData(info,context);

			info.AddValue ( "BaseLevel", baseLevel );
            info.AddValue("clipBuildings", this.clipAgainstTerrain);
		}


		#endregion

		#region IDeserializationCallback Implementation

		public override void OnDeserialization(object sender)
		{
			base.OnDeserialization(sender);
		}

		#endregion

		#endregion
    }
}
