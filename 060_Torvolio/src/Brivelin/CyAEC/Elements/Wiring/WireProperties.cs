/*
 * Holds the per-wire settings: whether each end adjusts its position automatically, the wiring
 * type identifier and the line style. Values are copied between instances, saved with the
 * document, read from and written to configuration defaults, and edited through
 * WirePropertiesPage. The default wiring type is the first entry of BaseWire.GlobalWireTypes. It
 * therefore depends on which wire types are registered when an instance is built or validated.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;
using Brivelin.PrilaZo.Attributes;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyMath;
using Brivelin.CyCore;
using Brivelin.CyCore.Hatchures;

namespace Brivelin.CyAEC.Elements.Wiring
{
	[Serializable]
	public class WireProperties :
		BaseProperties,
		ICyDialogPageProvider,
		ICyDialogDefaultsProvider
	{
		private bool autoAdjustSourcePos;
		private bool autoAdjustTargetPos;
		private string wiringType;
		private LineProperties lineProperties;

		public WireProperties()
			: base(typeof(BaseWire), 0)
		{
			// New instances adjust both ends automatically.
			this.autoAdjustSourcePos = true;
			this.autoAdjustTargetPos = true;

			// This is empty when no wire types are registered yet.
			this.wiringType = DefaultWiringType;
			this.lineProperties = new LineProperties();
		}

		public WireProperties(WireProperties source)
			: base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source", "Trying to initialize a 'WireProperties' object using a null reference.");
			}

			// This fresh instance stays in place only if the source has no line properties;
			// otherwise CopyValuesTo replaces it with a clone of the source's.
			lineProperties = new LineProperties();
			source.CopyValuesTo(this, true);
		}

		protected WireProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			autoAdjustSourcePos = info.GetBoolean("autoAdjustSourcePos");
			autoAdjustTargetPos = info.GetBoolean("autoAdjustTargetPos");

			try
			{
				// Stored data without a wiringType entry makes GetString throw, and the type then
				// falls back to the current default.
				wiringType = info.GetString("wiringType");
			}
			catch
			{
				wiringType = DefaultWiringType;
			}

			lineProperties = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			// Copying onto itself does nothing, and any other destination must be a WireProperties
			// or an exception is thrown.
			if (destination == this)
			{
				return;
			}

			WireProperties other = destination as WireProperties;
			if (other == null)
			{
				throw new BaseArgumentException("Parameter 'destination' is not of type 'WireProperties'.");
			}

			// This path copies line values into the destination's existing LineProps instead of
			// cloning, so the destination keeps its own LineProperties object.
			CopyValuesTo(other, false);
		}

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}

			WirePropertiesPage page = new WirePropertiesPage();
			page.SetDataReference(this);
			page.ListImage = ResourceHelper.LoadBitmap("imgWiring32");
			page.TreeImage = ResourceHelper.LoadBitmap("imgWiring16");

			// The page is nested under the parent page node when one is given; otherwise it is
			// added at the top level of the container.
			if (args.ParentPageNode != null)
			{
				args.ParentPageNode.PageNodes.Add(page);
			}
			else
			{
				args.PageContainer.PageNodes.Add(page);
			}

			return true;
		}

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
			{
				return false;
			}

			// Missing keys give true for both flags and the current default wiring type, which
			// matches the parameterless constructor.
			autoAdjustSourcePos = configCategory.GetValue<bool>("autoAdjustSourcePos", true);
			autoAdjustTargetPos = configCategory.GetValue<bool>("autoAdjustTargetPos", true);
			wiringType = configCategory.GetValue<string>("wiringType", DefaultWiringType);

			lineProperties.ReadDefaults(eventArgs);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
			{
				return false;
			}

			configCategory.SetValue("autoAdjustSourcePos", autoAdjustSourcePos);
			configCategory.SetValue("autoAdjustTargetPos", autoAdjustTargetPos);
			configCategory.SetValue("wiringType", wiringType);

			// The three wire settings are written first, and the method returns whatever the line
			// properties' write returns.
			return lineProperties.WriteDefaults(eventArgs);
		}

		public override object Clone()
		{
			return new WireProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("autoAdjustSourcePos", autoAdjustSourcePos);
			info.AddValue("autoAdjustTargetPos", autoAdjustTargetPos);
			info.AddValue("wiringType", this.wiringType);
			info.AddValue("LineProps", lineProperties);
		}

		public bool AutoAdjustSourcePos
		{
			get { return autoAdjustSourcePos; }
			set { autoAdjustSourcePos = value; }
		}

		public bool AutoAdjustTargetPos
		{
			get { return autoAdjustTargetPos; }
			set { autoAdjustTargetPos = value; }
		}

		public string WiringType
		{
			get { return wiringType; }
			set { wiringType = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strLineProperties", AssignablePropertyType.Standard)]
		public LineProperties LineProps
		{
			get { return lineProperties; }
			set { lineProperties = value; }
		}

		private static string DefaultWiringType
		{
			get
			{
				if (BaseWire.GlobalWireTypes.Count > 0)
				{
					return BaseWire.GlobalWireTypes[0].Identifier;
				}

				return string.Empty;
			}
		}

		/// <summary>
		/// Ensure that the wiring type exists, assign a default otherwise.
		/// </summary>
		public void ValidateWiringType()
		{
			// An empty type, or one that is no longer in GlobalWireTypes, is replaced by the
			// default. That default is itself empty when no types are registered.
			if (string.IsNullOrEmpty(this.wiringType) || BaseWire.GlobalWireTypes.ContainsIdentifier(this.wiringType) == false)
			{
				this.wiringType = WireProperties.DefaultWiringType;
			}
		}

		private void CopyValuesTo(WireProperties other, bool cloneSubProperties)
		{
			other.autoAdjustSourcePos = this.autoAdjustSourcePos;
			other.autoAdjustTargetPos = this.autoAdjustTargetPos;
			other.wiringType = this.wiringType;

			// With cloneSubProperties false, line values are copied into other.LineProps. With
			// true, other gets a clone of this instance's line properties, or keeps its own when
			// this one has none.
			if (cloneSubProperties == false)
			{
				this.LineProps.CopyValuesTo(other.LineProps);
			}
			else if (this.lineProperties != null)
			{
				other.lineProperties = (LineProperties)this.lineProperties.Clone();
			}
		}
	}
}
