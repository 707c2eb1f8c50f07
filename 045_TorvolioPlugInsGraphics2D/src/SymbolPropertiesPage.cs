/*
 * Dialog page for editing a symbol's size, name and optional fill and line overrides, with a live
 * preview. OnInitDialogPage reads the SymbolProperties from Data and seeds the previews.
 * UpdateDialogData then copies values into the controls or back into the properties, re-applies
 * the aspect ratio and refreshes which controls are enabled. The preview draws a clone of the
 * parent symbol with the overrides applied; it is redrawn when the view loads, when a properties
 * preview changes and after reading dialog data. The shared updatingDialogData flag stops control
 * updates from re-entering these handlers.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.PlugIns.Graphics2D
{
	public class SymbolPropertiesPage : CyUserDialogPage
	{
		private RadioButton optKeepHeight;
		private RadioButton optKeepWidth;
		private CheckBox chkKeepAspectRatio;
		private Label lblHeight;
		private NumericEditor numHeight;
		private NumericEditor numWidth;
		private Label lblWidth;
		private GroupBox grpDimensions;
		private GroupBox grpFillProps;
		private FillPropertiesPreview prvFillProperties;
		private LinePropertiesPreview prvLineProperties;
		private View2DControl view2DControl;
		private SymbolProperties symbolProps;
		private readonly Container components;
		private CheckBox chkChangeFillProps;
		private Label lblHintText;
		private Label lblHint;
		private CheckBox chkChangeLineProps;
		private Label label1;
		/// <summary>
		/// Clone of parentSymbol made on the first UpdatePreview and reused afterwards; preview
		/// overrides and fill resets are applied to its objects.
		/// </summary>
		private BSymbol symbol;
		private TextBox txtObjecName;
		private Label lblObjectName;
		private BSymbol parentSymbol;

		public SymbolPropertiesPage()
		{
			this.InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();

			base.Dispose(disposing);
		}


		#region Infrstructure

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			symbolProps = Data as SymbolProperties;
			if (symbolProps != null)
			{
				parentSymbol = symbolProps.Parent as BSymbol;
				// The fill checkbox is enabled only when EmptyFillPropsIndizies lists at least one
				// object; the previews get fresh defaults when no override exists yet, so there
				// are always values to edit.
				chkChangeFillProps.Enabled = symbolProps.EmptyFillPropsIndizies.Count > 0;
				prvLineProperties.LineProperties = symbolProps.LineProps ?? new LineProperties();
				prvFillProperties.FillProperties = symbolProps.FillProps ?? new HatchFillProperties();
			}
			base.OnInitDialogPage(sender, e);
		}

		//  Updates the dialog data.
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Re-entry guard, because setting control values below can raise change events that
			// call back into the page.
			if (updatingDialogData) return UpdateDialogDataResult.None;

			symbolProps = Data as SymbolProperties;
			if (symbolProps == null) return UpdateDialogDataResult.ErrorLoadingData;

			updatingDialogData = true;

			UpdateDialogDataResult result;
			if (updateDialogData == false)	// set dialog data
			{
				numWidth.Value = symbolProps.Width;
				numHeight.Value = symbolProps.Height;
				chkKeepAspectRatio.Checked = symbolProps.KeepAspectRatio;
				optKeepWidth.Checked = symbolProps.KeepWidth;
				optKeepHeight.Checked = !symbolProps.KeepWidth;
				chkChangeFillProps.Checked = symbolProps.FillProps != null;
				chkChangeLineProps.Checked = symbolProps.LineProps != null;
				txtObjecName.Text = symbolProps.ObjectName;
				result = UpdateDialogDataResult.SetDialogDataOk;
			}
			else	// get dialog data
			{
				// Update properties
				symbolProps.FillProps = chkChangeFillProps.Checked ? prvFillProperties.FillProperties : null;
				// An unchecked box clears the override to null, which EnableDialogItems and
				// UpdatePreview read as no override.
				symbolProps.LineProps = chkChangeLineProps.Checked ? prvLineProperties.LineProperties : null;
				// change hatchures whose fill prop wasn't set so that they are filled with nothing
				if (symbolProps.FillProps == null)
				{
					// Each listed object of the preview clone gets FillStyle.None.
					foreach (int v2dStructIndex in symbolProps.EmptyFillPropsIndizies)
					{
						symbol.V2DObjects[v2dStructIndex].FillProps.FillStyle = FillStyle.None;
					}
				}
				// assign all misc dialog data
				symbolProps.Width = numWidth.Value;
				symbolProps.Height = numHeight.Value;
				symbolProps.KeepAspectRatio = chkKeepAspectRatio.Checked;
				symbolProps.KeepWidth = optKeepWidth.Checked;
				symbolProps.ObjectName = txtObjecName.Text;
				UpdatePreview();
				result = UpdateDialogDataResult.GetDialogDataOk;
			}
			// Runs in both directions, so the dependent dimension is recomputed and shown even
			// when only loading the data.
			if (AssertAspectRatio(symbolProps))
			{
				numWidth.Value = symbolProps.Width;
				numHeight.Value = symbolProps.Height;
			}
			EnableDialogItems();
			updatingDialogData = false;
			return result;

		}

		#endregion

		#region Events

		private void prvPropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			OnNonVisualParamChanged(sender, e);
			UpdatePreview();
		}

		/// <summary>
		/// The guard keeps the mirrored change on the other button from running its own handler and
		/// notifying a second time.
		/// </summary>
		private void optKeepWidth_CheckedChanged(object sender, EventArgs e)
		{
			if (updatingDialogData) return;
			updatingDialogData = true;
			optKeepHeight.Checked = !optKeepWidth.Checked;
			updatingDialogData = false;
			OnDialogPageChanged(optKeepWidth, null);
		}

		private void optKeepHeight_CheckedChanged(object sender, EventArgs e)
		{
			if (updatingDialogData) return;
			updatingDialogData = true;
			optKeepWidth.Checked = !optKeepHeight.Checked;
			updatingDialogData = false;
			OnDialogPageChanged(optKeepHeight, null);
		}

		#endregion Events

		#region Implementation

		private void EnableDialogItems()
		{
			if (symbolProps != null)
			{
				// With the ratio kept, only the kept dimension is editable and the other follows
				// it; without it both are editable and the choice buttons are disabled. The
				// previews follow the override state in symbolProps as of the last
				// UpdateDialogData.
				if (symbolProps.KeepAspectRatio)
				{
					numWidth.Enabled = symbolProps.KeepWidth;
					numHeight.Enabled = !symbolProps.KeepWidth;
					optKeepWidth.Enabled = true;
					optKeepHeight.Enabled = true;
				}
				else
				{
					numWidth.Enabled = true;
					numHeight.Enabled = true;
					optKeepWidth.Enabled = false;
					optKeepHeight.Enabled = false;
				}
				prvFillProperties.Enabled = symbolProps.FillProps != null;
				prvLineProperties.Enabled = symbolProps.LineProps != null;
			}
		}

		// When the symbol height or width is modified by the user then keep the symbols aspect ratio 
		// whenever chkKeepAspectRatio.Checked is selected.
		// optKeepXYZ serves to clarify which value is stable: Those now selected by optKeepXYZ preference.
		private static bool AssertAspectRatio(SymbolProperties props)
		{
			// Returns true whenever it adjusted a value. The ratio is width over height: with
			// ratio 2 and KeepWidth, width 10 gives height 5; keeping height 5 instead gives width
			// 10.
			if (props == null) return false;
			if (props.KeepAspectRatio == false) return false;
			if (props.KeepWidth)
			{
				props.Height = props.Width / props.GetSymbolAspectRatio();
			}
			else
			{
				props.Width = props.Height * props.GetSymbolAspectRatio();
			}
			return true;
		}

		// Update the preview by creating a symbol using the properties in the page.
		private void UpdatePreview()
		{
			view2DControl.ClearView();
			if (symbol == null)
			{
				if (parentSymbol != null)
					symbol = (BSymbol)parentSymbol.Clone();
				else
					return;
			}
			// Overrides are copied into the clone's existing objects, so the preview shows the
			// page's fill and line settings; objects without fill or line properties are left as
			// they are.
			V2DObjectList v2dObjects = new V2DObjectList(symbol.V2DObjects);	// no new vo instances so don't use symbol.V2DObjects
			foreach (V2DObject v2DObject in v2dObjects)
			{
				if (v2DObject.FillProps != null && symbolProps.FillProps != null)
					v2DObject.FillProps.CopyValuesFrom(symbolProps.FillProps);
				if (v2DObject.LineProps != null && symbolProps.LineProps != null)
					v2DObject.LineProps.CopyValuesFrom(symbolProps.LineProps);
			}
			view2DControl.DisableUpdate();	// no garbled view while Zoom()ing below
			view2DControl.Add(v2dObjects, true, false);
			view2DControl.ZoomAll();
			view2DControl.EnableUpdate(true);
		}

		#endregion Implementation

		#region Form Designer Generated Code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(SymbolPropertiesPage));
			this.optKeepHeight = new RadioButton();
			this.optKeepWidth = new RadioButton();
			this.chkKeepAspectRatio = new CheckBox();
			this.lblHeight = new Label();
			this.numHeight = new NumericEditor();
			this.numWidth = new NumericEditor();
			this.lblWidth = new Label();
			this.grpDimensions = new GroupBox();
			this.grpFillProps = new GroupBox();
			this.label1 = new Label();
			this.chkChangeFillProps = new CheckBox();
			this.lblHintText = new Label();
			this.lblHint = new Label();
			this.chkChangeLineProps = new CheckBox();
			this.view2DControl = new View2DControl();
			this.prvFillProperties = new FillPropertiesPreview();
			this.prvLineProperties = new LinePropertiesPreview();
			this.txtObjecName = new TextBox();
			this.lblObjectName = new Label();
			this.numHeight.BeginInit();
			this.numWidth.BeginInit();
			this.grpDimensions.SuspendLayout();
			this.grpFillProps.SuspendLayout();
			this.view2DControl.BeginInit();
			((ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// optKeepHeight
			// 
			resources.ApplyResources(this.optKeepHeight, "optKeepHeight");
			this.optKeepHeight.Name = "optKeepHeight";
			this.optKeepHeight.TabStop = true;
			this.optKeepHeight.UseVisualStyleBackColor = true;
			this.optKeepHeight.CheckedChanged += new EventHandler(optKeepHeight_CheckedChanged);
			// 
			// optKeepWidth
			// 
			resources.ApplyResources(this.optKeepWidth, "optKeepWidth");
			this.optKeepWidth.Name = "optKeepWidth";
			this.optKeepWidth.TabStop = true;
			this.optKeepWidth.UseVisualStyleBackColor = true;
			this.optKeepWidth.CheckedChanged += new EventHandler(optKeepWidth_CheckedChanged);
			// 
			// chkKeepAspectRatio
			// 
			resources.ApplyResources(this.chkKeepAspectRatio, "chkKeepAspectRatio");
			this.chkKeepAspectRatio.Name = "chkKeepAspectRatio";
			this.chkKeepAspectRatio.UseVisualStyleBackColor = true;
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeight, "numHeight");
			this.numHeight.MaxValue = 100000D;
			this.numHeight.MinValue = 0.001D;
			this.numHeight.Name = "numHeight";
			this.numHeight.ValueType = NumericValueType.Length;
			// 
			// numWidth
			// 
			this.numWidth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numWidth, "numWidth");
			this.numWidth.MaxValue = 100000D;
			this.numWidth.MinValue = 0.001D;
			this.numWidth.Name = "numWidth";
			this.numWidth.ValueType = NumericValueType.Length;
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// grpDimensions
			// 
			this.grpDimensions.Controls.Add(this.lblObjectName);
			this.grpDimensions.Controls.Add(this.txtObjecName);
			this.grpDimensions.Controls.Add(this.optKeepHeight);
			this.grpDimensions.Controls.Add(this.lblWidth);
			this.grpDimensions.Controls.Add(this.optKeepWidth);
			this.grpDimensions.Controls.Add(this.numWidth);
			this.grpDimensions.Controls.Add(this.chkKeepAspectRatio);
			this.grpDimensions.Controls.Add(this.numHeight);
			this.grpDimensions.Controls.Add(this.lblHeight);
			resources.ApplyResources(this.grpDimensions, "grpDimensions");
			this.grpDimensions.Name = "grpDimensions";
			this.grpDimensions.TabStop = false;
			// 
			// grpFillProps
			// 
			this.grpFillProps.Controls.Add(this.label1);
			this.grpFillProps.Controls.Add(this.chkChangeFillProps);
			this.grpFillProps.Controls.Add(this.lblHintText);
			this.grpFillProps.Controls.Add(this.lblHint);
			this.grpFillProps.Controls.Add(this.chkChangeLineProps);
			this.grpFillProps.Controls.Add(this.view2DControl);
			this.grpFillProps.Controls.Add(this.prvFillProperties);
			this.grpFillProps.Controls.Add(this.prvLineProperties);
			resources.ApplyResources(this.grpFillProps, "grpFillProps");
			this.grpFillProps.Name = "grpFillProps";
			this.grpFillProps.TabStop = false;
			// 
			// label1
			// 
			this.label1.ForeColor = Color.Green;
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// chkChangeFillProps
			// 
			resources.ApplyResources(this.chkChangeFillProps, "chkChangeFillProps");
			this.chkChangeFillProps.Name = "chkChangeFillProps";
			this.chkChangeFillProps.UseVisualStyleBackColor = true;
			// 
			// lblHintText
			// 
			this.lblHintText.ForeColor = Color.Green;
			resources.ApplyResources(this.lblHintText, "lblHintText");
			this.lblHintText.Name = "lblHintText";
			// 
			// lblHint
			// 
			resources.ApplyResources(this.lblHint, "lblHint");
			this.lblHint.ForeColor = Color.Green;
			this.lblHint.Name = "lblHint";
			// 
			// chkChangeLineProps
			// 
			resources.ApplyResources(this.chkChangeLineProps, "chkChangeLineProps");
			this.chkChangeLineProps.Name = "chkChangeLineProps";
			this.chkChangeLineProps.UseVisualStyleBackColor = true;
			// 
			// view2DControl
			// 
			this.view2DControl.AllowZoom = false;
			this.view2DControl.BackColor = Color.White;
			this.view2DControl.DisablePainting = false;
			this.view2DControl.HideLineWidth = false;
			resources.ApplyResources(this.view2DControl, "view2DControl");
			this.view2DControl.Name = "view2DControl";
			this.view2DControl.Loaded += view2DControl_Loaded;
			// 
			// prvFillProperties
			// 
			this.prvFillProperties.Cursor = Cursors.Hand;
			this.prvFillProperties.FillProperties = null;
			resources.ApplyResources(this.prvFillProperties, "prvFillProperties");
			this.prvFillProperties.Name = "prvFillProperties";
			this.prvFillProperties.PropertiesChanged += prvPropertiesChanged;
			// 
			// prvLineProperties
			// 
			this.prvLineProperties.Cursor = Cursors.Hand;
			resources.ApplyResources(this.prvLineProperties, "prvLineProperties");
			this.prvLineProperties.Name = "prvLineProperties";
			this.prvLineProperties.PropertiesChanged += prvPropertiesChanged;
			// 
			// txtObjecName
			// 
			resources.ApplyResources(this.txtObjecName, "txtObjecName");
			this.txtObjecName.Name = "txtObjecName";
			// 
			// lblObjectName
			// 
			resources.ApplyResources(this.lblObjectName, "lblObjectName");
			this.lblObjectName.Name = "lblObjectName";
			// 
			// SymbolPropertiesPage
			// 
			this.Controls.Add(this.grpFillProps);
			this.Controls.Add(this.grpDimensions);
			this.Name = "SymbolPropertiesPage";
			resources.ApplyResources(this, "$this");
			this.numHeight.EndInit();
			this.numWidth.EndInit();
			this.grpDimensions.ResumeLayout(false);
			this.grpDimensions.PerformLayout();
			this.grpFillProps.ResumeLayout(false);
			this.grpFillProps.PerformLayout();
			this.view2DControl.EndInit();
			((ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}

		#endregion

		/// <summary>
		/// The first preview is drawn once the view control has loaded.
		/// </summary>
		private void view2DControl_Loaded(object sender, EventArgs e)
		{
			UpdatePreview();
		}
	}
}
