/*
 * Lays out the bounds editor as nine numeric fields in one group box, each a length limited to
 * -10000..10000. Min and max fields share OnValueChanging and OnMinValueChanged, so editing either
 * moves the box; only extent fields reach the resize handlers.
 */
namespace Torvolio.CyGUI.Controls
{
	partial class BoundsEditor
	{
		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BoundsEditor));
			this.grpBounds = new System.Windows.Forms.GroupBox();
			this.lblMax = new System.Windows.Forms.Label();
			this.lblExtent = new System.Windows.Forms.Label();
			this.lblMin = new System.Windows.Forms.Label();
			this.numMaxZ = new NumericEditor();
			this.numMaxY = new NumericEditor();
			this.numMaxX = new NumericEditor();
			this.numExtentZ = new NumericEditor();
			this.numExtentY = new NumericEditor();
			this.numExtentX = new NumericEditor();
			this.lblDirZ = new System.Windows.Forms.Label();
			this.numMinZ = new NumericEditor();
			this.lblDirY = new System.Windows.Forms.Label();
			this.lblDirX = new System.Windows.Forms.Label();
			this.numMinY = new NumericEditor();
			this.numMinX = new NumericEditor();
			this.grpBounds.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numMaxZ)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numMaxY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numMaxX)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numExtentZ)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numExtentY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numExtentX)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numMinZ)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numMinY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numMinX)).BeginInit();
			this.SuspendLayout();
			// 
			// grpBounds
			// 
			this.grpBounds.Controls.Add(this.lblMax);
			this.grpBounds.Controls.Add(this.lblExtent);
			this.grpBounds.Controls.Add(this.lblMin);
			this.grpBounds.Controls.Add(this.numMaxZ);
			this.grpBounds.Controls.Add(this.numMaxY);
			this.grpBounds.Controls.Add(this.numMaxX);
			this.grpBounds.Controls.Add(this.numExtentZ);
			this.grpBounds.Controls.Add(this.numExtentY);
			this.grpBounds.Controls.Add(this.numExtentX);
			this.grpBounds.Controls.Add(this.lblDirZ);
			this.grpBounds.Controls.Add(this.numMinZ);
			this.grpBounds.Controls.Add(this.lblDirY);
			this.grpBounds.Controls.Add(this.lblDirX);
			this.grpBounds.Controls.Add(this.numMinY);
			this.grpBounds.Controls.Add(this.numMinX);
			resources.ApplyResources(this.grpBounds, "grpBounds");
			this.grpBounds.Name = "grpBounds";
			this.grpBounds.TabStop = false;
			// 
			// lblMax
			// 
			resources.ApplyResources(this.lblMax, "lblMax");
			this.lblMax.Name = "lblMax";
			// 
			// lblExtent
			// 
			resources.ApplyResources(this.lblExtent, "lblExtent");
			this.lblExtent.Name = "lblExtent";
			// 
			// lblMin
			// 
			resources.ApplyResources(this.lblMin, "lblMin");
			this.lblMin.Name = "lblMin";
			// 
			// numMaxZ
			// 
			this.numMaxZ.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numMaxZ, "numMaxZ");
			this.numMaxZ.MaxValue = 10000D;
			this.numMaxZ.MinValue = -10000D;
			this.numMaxZ.Name = "numMaxZ";
			this.numMaxZ.ValueType = NumericValueType.Length;
			this.numMaxZ.ValueChanging += new System.EventHandler(this.OnValueChanging);
			this.numMaxZ.ValueChanged += new System.EventHandler(this.OnMinValueChanged);
			// 
			// numMaxY
			// 
			this.numMaxY.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numMaxY, "numMaxY");
			this.numMaxY.MaxValue = 10000D;
			this.numMaxY.MinValue = -10000D;
			this.numMaxY.Name = "numMaxY";
			this.numMaxY.ValueType = NumericValueType.Length;
			this.numMaxY.ValueChanging += new System.EventHandler(this.OnValueChanging);
			this.numMaxY.ValueChanged += new System.EventHandler(this.OnMinValueChanged);
			// 
			// numMaxX
			// 
			this.numMaxX.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numMaxX, "numMaxX");
			this.numMaxX.MaxValue = 10000D;
			this.numMaxX.MinValue = -10000D;
			this.numMaxX.Name = "numMaxX";
			this.numMaxX.ValueType = NumericValueType.Length;
			this.numMaxX.ValueChanging += new System.EventHandler(this.OnValueChanging);
			this.numMaxX.ValueChanged += new System.EventHandler(this.OnMinValueChanged);
			// 
			// numExtentZ
			// 
			this.numExtentZ.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numExtentZ, "numExtentZ");
			this.numExtentZ.MaxValue = 10000D;
			this.numExtentZ.MinValue = -10000D;
			this.numExtentZ.Name = "numExtentZ";
			this.numExtentZ.ValueType = NumericValueType.Length;
			this.numExtentZ.ValueChanging += new System.EventHandler(this.OnExtentValueChanging);
			this.numExtentZ.ValueChanged += new System.EventHandler(this.OnExtentValueChanged);
			// 
			// numExtentY
			// 
			this.numExtentY.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numExtentY, "numExtentY");
			this.numExtentY.MaxValue = 10000D;
			this.numExtentY.MinValue = -10000D;
			this.numExtentY.Name = "numExtentY";
			this.numExtentY.ValueType = NumericValueType.Length;
			this.numExtentY.ValueChanging += new System.EventHandler(this.OnExtentValueChanging);
			this.numExtentY.ValueChanged += new System.EventHandler(this.OnExtentValueChanged);
			// 
			// numExtentX
			// 
			this.numExtentX.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numExtentX, "numExtentX");
			this.numExtentX.MaxValue = 10000D;
			this.numExtentX.MinValue = -10000D;
			this.numExtentX.Name = "numExtentX";
			this.numExtentX.ValueType = NumericValueType.Length;
			this.numExtentX.ValueChanging += new System.EventHandler(this.OnExtentValueChanging);
			this.numExtentX.ValueChanged += new System.EventHandler(this.OnExtentValueChanged);
			// 
			// lblDirZ
			// 
			resources.ApplyResources(this.lblDirZ, "lblDirZ");
			this.lblDirZ.Name = "lblDirZ";
			// 
			// numMinZ
			// 
			this.numMinZ.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numMinZ, "numMinZ");
			this.numMinZ.MaxValue = 10000D;
			this.numMinZ.MinValue = -10000D;
			this.numMinZ.Name = "numMinZ";
			this.numMinZ.ValueType = NumericValueType.Length;
			this.numMinZ.ValueChanging += new System.EventHandler(this.OnValueChanging);
			this.numMinZ.ValueChanged += new System.EventHandler(this.OnMinValueChanged);
			// 
			// lblDirY
			// 
			resources.ApplyResources(this.lblDirY, "lblDirY");
			this.lblDirY.Name = "lblDirY";
			// 
			// lblDirX
			// 
			resources.ApplyResources(this.lblDirX, "lblDirX");
			this.lblDirX.Name = "lblDirX";
			// 
			// numMinY
			// 
			this.numMinY.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numMinY, "numMinY");
			this.numMinY.MaxValue = 10000D;
			this.numMinY.MinValue = -10000D;
			this.numMinY.Name = "numMinY";
			this.numMinY.ValueType = NumericValueType.Length;
			this.numMinY.ValueChanging += new System.EventHandler(this.OnValueChanging);
			this.numMinY.ValueChanged += new System.EventHandler(this.OnMinValueChanged);
			// 
			// numMinX
			// 
			this.numMinX.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numMinX, "numMinX");
			this.numMinX.MaxValue = 10000D;
			this.numMinX.MinValue = -10000D;
			this.numMinX.Name = "numMinX";
			this.numMinX.ValueType = NumericValueType.Length;
			this.numMinX.ValueChanging += new System.EventHandler(this.OnValueChanging);
			this.numMinX.ValueChanged += new System.EventHandler(this.OnMinValueChanged);
			// 
			// BoundsEditor
			// 
			this.Controls.Add(this.grpBounds);
			this.Name = "BoundsEditor";
			resources.ApplyResources(this, "$this");
			this.grpBounds.ResumeLayout(false);
			this.grpBounds.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numMaxZ)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numMaxY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numMaxX)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numExtentZ)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numExtentY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numExtentX)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numMinZ)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numMinY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numMinX)).EndInit();
			this.ResumeLayout(false);
		}

		#endregion

		private System.Windows.Forms.GroupBox grpBounds;
		private System.Windows.Forms.Label lblMax;
		private System.Windows.Forms.Label lblExtent;
		private System.Windows.Forms.Label lblMin;
		private System.Windows.Forms.Label lblDirY;
		private System.Windows.Forms.Label lblDirX;
		private System.Windows.Forms.Label lblDirZ;
		private NumericEditor numMinY;
		private NumericEditor numMinX;
		private NumericEditor numMinZ;
		private NumericEditor numMaxZ;
		private NumericEditor numMaxY;
		private NumericEditor numMaxX;
		/// <summary>
		/// The extent fields are the only controls routed to OnExtentValueChanging and
		/// OnExtentValueChanged.
		/// </summary>
		private NumericEditor numExtentZ;
		private NumericEditor numExtentY;
		private NumericEditor numExtentX;
	}
}
