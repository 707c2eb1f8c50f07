/*
 * Stores a plan view's name and scale, clones and serializes them, and copies them into another
 * instance of the same type. They are edited through a dialog page bound to the instance and
 * loaded from and saved to a configuration category as the "Name" and "Scale" options.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.PlanComposition.Plan
{
	[Serializable]
	public class ViewPlanProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// The field starts at 50, while ReadDefaults falls back to 100 when no stored scale
		/// exists.
		/// </summary>
		private double scale = 50.0;
		public double Scale
		{
			get
			{
				return this.scale;
			}
			set
			{
				this.scale = value;
			}
		}
		public ViewPlanProperties() : base(typeof(BViewPlan), 0)
		{
		}
		public ViewPlanProperties(ViewPlanProperties source) : base(source)
		{
			this.scale = source.scale;
		}
		protected ViewPlanProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Reads the same "Scale" key that GetObjectData writes.
			this.scale = (double)info.GetValue("Scale", typeof(double));
		}
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Scale", this.scale);
		}
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			// Copying onto itself is a no-op, and any other destination type throws. Only the name
			// and scale are copied.
			if (destination == this)
			{
				return;
			}
			ViewPlanProperties viewPlanProperties = destination as ViewPlanProperties;
			if (!(destination is ViewPlanProperties))
			{
				throw new BaseArgumentException("Parameter has not type 'ViewPlanProperties'.", "destination");
			}
			viewPlanProperties.objectName = this.objectName;
			viewPlanProperties.scale = this.scale;
		}
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			// The page edits this instance directly. It is placed under the given parent node, or
			// at top level when there is none.
			ViewPlanPropertiesPage viewPlanPropertiesPage = new ViewPlanPropertiesPage();
			viewPlanPropertiesPage.SetDataReference(this);
			viewPlanPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgViewProperties32");
			viewPlanPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgViewProperties16");
			if (args.ParentPageNode != null)
			{
				args.ParentPageNode.PageNodes.Add(viewPlanPropertiesPage);
			}
			else
			{
				args.PageContainer.PageNodes.Add(viewPlanPropertiesPage);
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
			CyConfigOption cyConfigOption = configCategory.Options["Name"];
			if (cyConfigOption != null && cyConfigOption.Value != null)
			{
				this.objectName = (string)cyConfigOption.Value;
			}
			else
			{
				this.objectName = string.Empty;
			}
			cyConfigOption = configCategory.Options["Scale"];
			if (cyConfigOption != null && cyConfigOption.Value != null)
			{
				// The stored option must hold a boxed double, or the cast throws. Missing options
				// reset the name to empty and the scale to 100.
				this.scale = (double)cyConfigOption.Value;
			}
			else
			{
				this.scale = 100.0;
			}
			return true;
		}
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
			{
				return false;
			}
			CyConfigOption cyConfigOption = configCategory.Options["Name", true];
			if (cyConfigOption != null)
			{
				cyConfigOption.Value = this.objectName;
			}
			cyConfigOption = configCategory.Options["Scale", true];
			if (cyConfigOption != null)
			{
				cyConfigOption.Value = this.scale;
			}
			// The result depends on whether the configuration could persist the changes, not just
			// on whether the options were set.
			return configCategory.Configuration.PersistChanges();
		}
		public override object Clone()
		{
			return new ViewPlanProperties(this);
		}
	}
}
