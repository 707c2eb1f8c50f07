using System;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The settings of the reference grid of the 2D views: whether it is on, its spacing, and the radial grid around the last point (angle steps, length steps, projection of snapped points).
	/// </summary>
	public class GridSettings : CyDialogData, ICyDialogDefaultsProvider
	{
		private bool enabled = true;
		private double gridSize = 0.125;
		private bool radialGridEnabled = false;
		private double radialDivision = Math.PI / 12.0;
		private bool radialLengthDivision = false;
		private bool radialProjectPoint = false;

		public GridSettings() : base()
		{
		}

		public GridSettings(GridSettings source) : base(source)
		{
			source.CopyValuesTo(this);
		}

		/// <summary>
		/// True when points snap to the grid.
		/// </summary>
		public bool Enabled
		{
			get { return this.enabled; }
			set { this.enabled = value; }
		}

		/// <summary>
		/// The spacing of the grid (world units).
		/// </summary>
		public double GridSize
		{
			get { return this.gridSize; }
			set { this.gridSize = value; }
		}

		/// <summary>
		/// True when points snap to the radial grid around the last point.
		/// </summary>
		public bool RadialGridEnabled
		{
			get { return this.radialGridEnabled; }
			set { this.radialGridEnabled = value; }
		}

		/// <summary>
		/// The angle between the rays of the radial grid (radians).
		/// </summary>
		public double RadialDivision
		{
			get { return this.radialDivision; }
			set { this.radialDivision = value; }
		}

		/// <summary>
		/// True when the radial grid also steps the length by the grid spacing.
		/// </summary>
		public bool RadialLengthDivision
		{
			get { return this.radialLengthDivision; }
			set { this.radialLengthDivision = value; }
		}

		/// <summary>
		/// True when the radial grid projects the snapped point onto its rays.
		/// </summary>
		public bool RadialProjectPoint
		{
			get { return this.radialProjectPoint; }
			set { this.radialProjectPoint = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			GridSettings target = destination as GridSettings;
			if (target == null || target == this)
			{
				return;
			}

			target.enabled = this.enabled;
			target.gridSize = this.gridSize;
			target.radialGridEnabled = this.radialGridEnabled;
			target.radialDivision = this.radialDivision;
			target.radialLengthDivision = this.radialLengthDivision;
			target.radialProjectPoint = this.radialProjectPoint;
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
			this.gridSize = category.GetValue("GridSize", this.gridSize);
			this.radialGridEnabled = category.GetValue("RadialGridEnabled", this.radialGridEnabled);
			this.radialDivision = category.GetValue("RadialDivision", this.radialDivision);
			this.radialLengthDivision = category.GetValue("RadialLengthDivision", this.radialLengthDivision);
			this.radialProjectPoint = category.GetValue("RadialProjectPoint", this.radialProjectPoint);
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
			category.SetValue("GridSize", this.gridSize);
			category.SetValue("RadialGridEnabled", this.radialGridEnabled);
			category.SetValue("RadialDivision", this.radialDivision);
			category.SetValue("RadialLengthDivision", this.radialLengthDivision);
			category.SetValue("RadialProjectPoint", this.radialProjectPoint);
			return category.Configuration.PersistChanges();
		}

		public override object Clone()
		{
			return new GridSettings(this);
		}
	}
}
