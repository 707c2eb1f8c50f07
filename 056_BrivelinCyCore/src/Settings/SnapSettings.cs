using System;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The settings of snapping to objects: whether it is on, the snap radius in pixels and the kinds of objects snapped to.
	/// </summary>
	public class SnapSettings : CyDialogData, ICyDialogDefaultsProvider
	{
		private bool enabled = true;
		private int snapRadius = 8;
		private TypeList snapableObjects = new TypeList();
		private bool snapLineEndpoints = true;
		private bool snapLines = true;
		private bool snapDynReferenceLines = true;

		public SnapSettings() : base()
		{
		}

		public SnapSettings(SnapSettings source) : base(source)
		{
			source.CopyValuesTo(this);
		}

		/// <summary>
		/// True when the cursor snaps to objects.
		/// </summary>
		public bool Enabled
		{
			get { return this.enabled; }
			set { this.enabled = value; }
		}

		/// <summary>
		/// The radius around the cursor in which it snaps (pixels).
		/// </summary>
		public int SnapRadius
		{
			get { return this.snapRadius; }
			set { this.snapRadius = value; }
		}

		/// <summary>
		/// The kinds of objects snapped to; empty for all.
		/// </summary>
		public TypeList SnapableObjects
		{
			get { return this.snapableObjects; }
		}

		/// <summary>
		/// True when the cursor snaps to the end points of lines (in 2D views).
		/// </summary>
		public bool SnapLineEndpoints
		{
			get { return this.snapLineEndpoints; }
			set { this.snapLineEndpoints = value; }
		}

		/// <summary>
		/// True when the cursor snaps onto lines (in 2D views).
		/// </summary>
		public bool SnapLines
		{
			get { return this.snapLines; }
			set { this.snapLines = value; }
		}

		/// <summary>
		/// True when the cursor snaps to the dynamic reference lines through the tool's points (in 2D views).
		/// </summary>
		public bool SnapDynReferenceLines
		{
			get { return this.snapDynReferenceLines; }
			set { this.snapDynReferenceLines = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			SnapSettings target = destination as SnapSettings;
			if (target == null || target == this)
			{
				return;
			}

			target.enabled = this.enabled;
			target.snapRadius = this.snapRadius;
			target.snapableObjects = new TypeList(this.snapableObjects);
			target.snapLineEndpoints = this.snapLineEndpoints;
			target.snapLines = this.snapLines;
			target.snapDynReferenceLines = this.snapDynReferenceLines;
		}

		/// <summary>
		/// Reads the values from the configuration; false when nothing was written yet.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			this.enabled = category.GetValue("Enabled", this.enabled);
			this.snapRadius = category.GetValue("SnapRadius", this.snapRadius);
			this.snapLineEndpoints = category.GetValue("SnapLineEndpoints", this.snapLineEndpoints);
			this.snapLines = category.GetValue("SnapLines", this.snapLines);
			this.snapDynReferenceLines = category.GetValue("SnapDynReferenceLines", this.snapDynReferenceLines);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			category.SetValue("Enabled", this.enabled);
			category.SetValue("SnapRadius", this.snapRadius);
			category.SetValue("SnapLineEndpoints", this.snapLineEndpoints);
			category.SetValue("SnapLines", this.snapLines);
			category.SetValue("SnapDynReferenceLines", this.snapDynReferenceLines);
			return category.Configuration.PersistChanges();
		}

		public override object Clone()
		{
			return new SnapSettings(this);
		}
	}
}
