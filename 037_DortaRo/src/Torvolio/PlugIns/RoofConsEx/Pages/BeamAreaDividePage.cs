/*
 * Edits how a beam area is divided, for the BeamDivideProperties object held in Data and its
 * Divider. UpdateDialogData copies values in both directions: passed false it fills the controls
 * from the divider, passed true it writes the controls back. A user edit goes through
 * Control_ValueChanged to SetDivider, which writes back and recomputes axis distances. It then
 * goes to UpdateDialog, which refreshes the controls and shows the divide cursor through a tool.
 * The shared updatingDialogData flag keeps programmatic control changes from feeding back into
 * this loop, and tab switches change the divider type.
 */
#region

using System;
using FenviVan.MelvaTix.Elements.BeamTools;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

#endregion

namespace Torvolio.PlugIns.RoofConsEx.Pages
{
	public class BeamAreaDividePage : CyUserDialogPage
	{
		/// <summary>
		/// Set only by UpdateDialog when the parent area has no ToolDivideBase of its own; that
		/// tool is pushed onto the document's tool stack and popped in OnFinishedDialogPage.
		/// </summary>
		private ToolDivideBase multiTool;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.GroupBox boxDistances;
		private Torvolio.CyGUI.Controls.NumericEditor numDist2;
		private System.Windows.Forms.Label lbDisP1;
		private System.Windows.Forms.Label lbTrussEcirca;
		private Torvolio.CyGUI.Controls.NumericEditor numDist1;
		private System.Windows.Forms.GroupBox boxBorder;
		private System.Windows.Forms.CheckBox chkBar2;
		private System.Windows.Forms.CheckBox chkBar1;
		private Torvolio.CyGUI.Controls.NumericEditor numE2;
		private System.Windows.Forms.Label lbBorderDist2;
		private Torvolio.CyGUI.Controls.NumericEditor numE1;
		private System.Windows.Forms.Label lbBorderDist1;
		private Torvolio.CyGUI.Controls.NumericEditor numEcirca;
		private System.Windows.Forms.Label lbCircaDist;
		private Torvolio.CyGUI.Controls.NumericEditor numFieldWidth;
		private System.Windows.Forms.Label lbFieldWidth;
		private Torvolio.CyGUI.Controls.NumericEditor numE;
		private System.Windows.Forms.Label lbDistance;
		private System.Windows.Forms.CheckBox chkUseBorderMeasures;
		private Torvolio.CyGUI.Controls.NumericEditor numCntBars;
		private System.Windows.Forms.Label lbCntBars;
		private System.Windows.Forms.CheckBox chkManuelDivide;
		private System.Windows.Forms.CheckBox chkManuelEleOverride;
		private Infragistics.Win.UltraWinTabControl.UltraTabControl ultraTabControl1;
		private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage ultraTabSharedControlsPage1;
		private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl1;
		private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl2;
		private Torvolio.CyGUI.Controls.NumericEditor numCntBarsFix;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.GroupBox groupBox1;
		private Infragistics.Win.UltraWinEditors.UltraOptionSet radioDividePoint;
		private System.Windows.Forms.Label lbFixDist;
		private Torvolio.CyGUI.Controls.NumericEditor numEFix;

		public BeamAreaDividePage()
		{
			InitializeComponent();

			// Every listed control funnels into one handler; numCntBars is wired separately in
			// InitializeComponent because a count change needs its own recalculation.
			chkManuelDivide.CheckedChanged      += Control_ValueChanged;
			chkManuelEleOverride.CheckedChanged += Control_ValueChanged;
			numDist1.ValueChanged               += Control_ValueChanged;
			numDist2.ValueChanged               += Control_ValueChanged;
			chkBar1.CheckedChanged              += Control_ValueChanged;
			chkBar2.CheckedChanged              += Control_ValueChanged;
			numEcirca.ValueChanged              += Control_ValueChanged;
			chkUseBorderMeasures.CheckedChanged += Control_ValueChanged;
			numE1.ValueChanged                  += Control_ValueChanged;
			numE2.ValueChanged                  += Control_ValueChanged;
			numE.ValueChanged                   += Control_ValueChanged;
			numEFix.ValueChanged                += Control_ValueChanged;
			radioDividePoint.ValueChanged       += Control_ValueChanged;
		}

		/// <summary>
		/// True when the ManuelDivide_NotFloor bit is set in ManuelStatus; the page shows
		/// chkManuelDivide as the inverse of this bit.
		/// </summary>
		private bool FloorFlagSet(BeamDivideProperties rbd)
		{
			return FlagSet.AnyFlagsSet(rbd.ManuelStatus,
				(int)ComponentManuelFlags.ManuelDivide_NotFloor);
		}

		private bool TrussFlagSet(BeamDivideProperties rbd)
		{
			return FlagSet.AnyFlagsSet(rbd.ManuelStatus,
				(int)ComponentManuelFlags.ManuelDivide_Truss);
		}

		/// <summary>
		/// Passed false, this fills the controls and returns SetControls; passed true, it stores
		/// the controls and returns GetControls. Any exception yields None.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			try
			{
				// Setting control values below raises ValueChanged events, which would call back
				// into this method through SetDivider; the flag makes those nested calls return at
				// once.
				if (updatingDialogData)
				{
					return UpdateDialogDataResult.None;
				}

				updatingDialogData = true;

				var rbd  = Data as BeamDivideProperties;
				var def  = rbd.Divider;
				// Depending on the concrete divider type, at most one of defv and defx is
				// non-null, and it selects which tab's controls are read or written.
				var defv = rbd.Divider as ParamDivideVariable;
				var defx = rbd.Divider as ParamDivideInvariable;

				UpdateDialogDataResult result;
				if (!updateDialogData)
				{
					result                              = UpdateDialogDataResult.SetControls;
					numDist1.Value                      = def.mStartPos;
					numDist2.Value                      = def.mEndPos;
					numFieldWidth.Value                 = def.Fieldbroad;
					chkBar1.Checked                     = def.mFixStart;
					chkBar2.Checked                     = def.mFixEnd;
					if (defv != null)
					{
						numEcirca.Value = defv.mAboutAxisMeasure;
					}
					else
					{
						numEcirca.Value = defx.AxisMeasure;
					}

					chkManuelDivide.Checked  = !FloorFlagSet(rbd);
					chkManuelEleOverride.Checked = TrussFlagSet(rbd);
					if (defx != null)
					{
						// Pa, Pe and Pm map to option indexes 0, 1 and 2; any other value leaves
						// the option set as it was.
						switch (defx.mSetParts)
						{
							case eParts.Pa:
								radioDividePoint.CheckedIndex = 0;
								break;
							case eParts.Pe:
								radioDividePoint.CheckedIndex = 1;
								break;
							case eParts.Pm:
								radioDividePoint.CheckedIndex = 2;
								break;
						}

						numEFix.Value   = defx.AxisMeasure;
						numCntBarsFix.Value = def.mCntBeams;
					}
					else if (defv != null)
					{
						chkUseBorderMeasures.Checked = def.useBorderMeasures;
						numE1.Value  = def.borderAxisMeasureBegin;
						numE2.Value  = def.borderAxisMeasureEnd;
						numE.Value   = def.AxisMeasure;
						numCntBars.Value = def.mCntBeams;
					}
				}
				else
				{
					result = UpdateDialogDataResult.GetControls;
					// An unchecked box sets the NotFloor bit, so after this branch FloorFlagSet
					// returns the inverse of the checkbox.
					if (!chkManuelDivide.Checked)
					{
						rbd.SetManuelFlag(ComponentManuelFlags.ManuelDivide_NotFloor);
					}
					else
					{
						rbd.RemoveManuelFlag(ComponentManuelFlags.ManuelDivide_NotFloor);
					}

					// Checking ORs in only the Truss bit, but unchecking calls
					// RemoveAllGeometricalFlags instead of clearing that single bit.
					if (chkManuelEleOverride.Checked)
					{
						rbd.ManuelStatus |= (int)ComponentManuelFlags.ManuelDivide_Truss;
					}
					else
					{
						rbd.RemoveAllGeometricalFlags();
					}

					// Start and end positions and the fixed-end flags are shared by both divider
					// types, so they are stored before the type-specific branch.
					def.mStartPos = numDist1.Value;
					def.mEndPos   = numDist2.Value;
					def.mFixStart = chkBar1.Checked;
					def.mFixEnd   = chkBar2.Checked;
					if (defx != null)
					{
						// Mirrors the read mapping; with no option selected (an index outside 0 to
						// 2) mSetParts is kept.
						switch (radioDividePoint.CheckedIndex)
						{
							case 0:
								defx.mSetParts = eParts.Pa;
								break;
							case 1:
								defx.mSetParts = eParts.Pe;
								break;
							case 2:
								defx.mSetParts = eParts.Pm;
								break;
						}

						defx.AxisMeasure = numEFix.Value;
					}
					else if (defv != null)
					{
						defv.mAboutAxisMeasure       = numEcirca.Value;
						def.useBorderMeasures        = chkUseBorderMeasures.Checked;
						def.borderAxisMeasureBegin   = numE1.Value;
						def.borderAxisMeasureEnd     = numE2.Value;
					}
				}

				// After either direction, enabled states are derived from the flags as now stored.
				// For example, with NotFloor set, both group boxes and the tab control are
				// disabled.
				numFieldWidth.Editable = false;
				numE.Editable          = false;
				var enabled = !FloorFlagSet(rbd);
				boxBorder.Enabled     = enabled;
				boxDistances.Enabled  = enabled;
				ultraTabControl1.Enabled = enabled;
				chkManuelEleOverride.Enabled   = TrussFlagSet(rbd);
				numE1.Editable          = def.useBorderMeasures;
				numE2.Editable          = def.useBorderMeasures;
				updatingDialogData    = false;
				return result;
			}
			catch
			{
				return UpdateDialogDataResult.None;
			}
		}

		/// <summary>
		/// Selects tab 0 for an invariable divider and tab 1 otherwise. The flag is saved and
		/// restored rather than cleared, so a caller that already had it raised keeps it raised.
		/// </summary>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			var oldUpdatingDialogData = updatingDialogData;
			updatingDialogData = true;
			try
			{
				var rbd = Data as BeamDivideProperties;
				if (rbd.Divider is ParamDivideInvariable)
				{
					ultraTabControl1.SelectedTab = ultraTabControl1.Tabs[0];
				}
				else
				{
					ultraTabControl1.SelectedTab = ultraTabControl1.Tabs[1];
				}
			}
			catch
			{
			}
			finally
			{
				updatingDialogData = oldUpdatingDialogData;
				base.OnInitDialogPage(sender, e);
			}
		}

		/// <summary>
		/// Tab 0 converts the divider to Invariable and tab 1 to VarFree. Only when
		/// ChangeDividerType reports a change are the controls reloaded, the divider recomputed and
		/// the view refreshed.
		/// </summary>
		private void ultraTabControl1_SelectedTabChanged(object sender,
			Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs e)
		{
			try
			{
				var tabindex    = ultraTabControl1.Tabs.IndexOf(e.Tab);
				var rbd         = Data as BeamDivideProperties;
				var res         = false;
				switch (tabindex)
				{
					case 0:
						res = rbd.ChangeDividerType(eDivideType.Invariable);
						break;
					case 1:
						res = rbd.ChangeDividerType(eDivideType.VarFree);
						break;
				}

				if (res)
				{
					UpdateDialogData(false);
					SetDivider();
					UpdateDialog();
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Pops the tool this page pushed, using CancelSilent, before the base class finishes the
		/// page.
		/// </summary>
		protected override void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
		{
			if (multiTool != null)
			{
				multiTool.Document.ToolStack.Pop(Torvolio.CyCore.Tools.Tool.Result.CancelSilent);
			}

			base.OnFinishedDialogPage(sender, e);
		}

		/// <summary>
		/// Reloads the controls first. If the area already has a divide tool, it only redraws that
		/// tool's cursor for the current divider. Otherwise it builds a new exclusive
		/// ToolDivideBase, prepares it with the properties and pushes it, returning early if
		/// preparation fails.
		/// </summary>
		private void UpdateDialog()
		{
			UpdateDialogData(false);
			if (BeamTool == null)
			{
				var rbd = Data as BeamDivideProperties;
				if (rbd == null)
				{
					return;
				}

				var rba = rbd.Parent as BaseBeamArea;
				if (rba == null)
				{
					return;
				}

				multiTool = new ToolDivideBase(rba.Document, rba.Foil, null, null, Torvolio.CyCore.Tools.Tool.ExclusiveMode.Exclusive);
				if (!multiTool.CreateRunningData(rbd))
				{
					return;
				}

				rba.Document.ToolStack.Push(multiTool, true);
				try
				{
					multiTool.ShowCursorInAllViews();
				}
				catch
				{
				}

				return;
			}

			var data = Data as BeamDivideProperties;
			if (data == null)
			{
				return;
			}

			BeamTool.ShowCursorInAllViews(data.Divider);
		}

		/// <summary>
		/// Ignores changes raised while controls are being filled; user edits are stored,
		/// recomputed and redrawn in that order.
		/// </summary>
		private void Control_ValueChanged(object sender, EventArgs e)
		{
			if (updatingDialogData)
			{
				return;
			}

			SetDivider();
			UpdateDialog();
		}

		/// <summary>
		/// The controls must be written back before GetAxisDists runs, or the distances would be
		/// computed from the old values. For an invariable divider the count is overwritten with
		/// -10 first.
		/// </summary>
		private void SetDivider()
		{
			UpdateDialogData(true);
			var def = Divider;
			var defx = Divider as ParamDivideInvariable;
			if (defx != null)
			{
				defx.mCntBeams = -10;
			}

			def.GetAxisDists();
		}

		/// <summary>
		/// Returns null when Data is not BeamDivideProperties, its parent is not a BaseBeamArea, or
		/// that area's multiTool3D is not a ToolDivideBase.
		/// </summary>
		private ToolDivideBase BeamTool
		{
			get
			{
				var rbd = Data as BeamDivideProperties;
				if (rbd == null)
				{
					return null;
				}

				var rba = rbd.Parent as BaseBeamArea;
				return rba?.multiTool3D as ToolDivideBase;
			}
		}

		private ParamFieldDivider Divider
		{
			get
			{
				var rbd = Data as BeamDivideProperties;
				return rbd?.Divider;
			}
		}

		private ParamDivideVariable DividerVari
		{
			get
			{
				var rbd = Data as BeamDivideProperties;
				return rbd?.Divider as ParamDivideVariable;
			}
		}

		private void numCntBars_ValueChanged(object sender, EventArgs e)
		{
			if (updatingDialogData)
			{
				return;
			}

			var defv = DividerVari;
			if (defv == null)
			{
				return;
			}

			// Acts only when the field differs from the stored count by more than 0.01. It stores
			// the value as mCntSep, recomputes, and then sets mAboutAxisMeasure slightly above the
			// resulting AxisMeasure. For example, AxisMeasure 0.8 and mCntBeams 4 give 0.8 +
			// 0.0025 = 0.8025.
			if (Util.Abs(defv.mCntBeams - numCntBars.Value) > 0.01)
			{
				defv.mCntSep       = numCntBars.Value;
				defv.GetAxisDists();
				defv.mAboutAxisMeasure = defv.AxisMeasure + 0.01 / defv.mCntBeams;
				UpdateDialog();
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		/// <summary>
		/// Tab one holds the fixed-divide controls, with a read-only count, and tab two holds the
		/// variable-divide controls. numDist1 and numDist2 accept -1000 to 1000, and all captions
		/// and positions come from the resource file.
		/// </summary>
		private void InitializeComponent()
		{
			var resources = new System.ComponentModel.ComponentResourceManager(typeof(BeamAreaDividePage));
			var valueListItem1 = new Infragistics.Win.ValueListItem();
			var valueListItem2 = new Infragistics.Win.ValueListItem();
			var valueListItem3 = new Infragistics.Win.ValueListItem();
			var ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			var ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			ultraTabPageControl1 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			numCntBarsFix = new Torvolio.CyGUI.Controls.NumericEditor();
			label1 = new System.Windows.Forms.Label();
			groupBox1 = new System.Windows.Forms.GroupBox();
			radioDividePoint = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			lbFixDist = new System.Windows.Forms.Label();
			numEFix = new Torvolio.CyGUI.Controls.NumericEditor();
			ultraTabPageControl2 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			numCntBars = new Torvolio.CyGUI.Controls.NumericEditor();
			lbCircaDist = new System.Windows.Forms.Label();
			lbCntBars = new System.Windows.Forms.Label();
			numEcirca = new Torvolio.CyGUI.Controls.NumericEditor();
			numE = new Torvolio.CyGUI.Controls.NumericEditor();
			lbBorderDist1 = new System.Windows.Forms.Label();
			lbDistance = new System.Windows.Forms.Label();
			numE1 = new Torvolio.CyGUI.Controls.NumericEditor();
			chkUseBorderMeasures = new System.Windows.Forms.CheckBox();
			lbBorderDist2 = new System.Windows.Forms.Label();
			numE2 = new Torvolio.CyGUI.Controls.NumericEditor();
			boxDistances = new System.Windows.Forms.GroupBox();
			numFieldWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			lbFieldWidth = new System.Windows.Forms.Label();
			numDist2 = new Torvolio.CyGUI.Controls.NumericEditor();
			lbDisP1 = new System.Windows.Forms.Label();
			lbTrussEcirca = new System.Windows.Forms.Label();
			numDist1 = new Torvolio.CyGUI.Controls.NumericEditor();
			boxBorder = new System.Windows.Forms.GroupBox();
			chkBar2 = new System.Windows.Forms.CheckBox();
			chkBar1 = new System.Windows.Forms.CheckBox();
			chkManuelDivide = new System.Windows.Forms.CheckBox();
			chkManuelEleOverride = new System.Windows.Forms.CheckBox();
			ultraTabControl1 = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
			ultraTabSharedControlsPage1 = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
			ultraTabPageControl1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)numCntBarsFix).BeginInit();
			groupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)radioDividePoint).BeginInit();
			((System.ComponentModel.ISupportInitialize)numEFix).BeginInit();
			ultraTabPageControl2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)numCntBars).BeginInit();
			((System.ComponentModel.ISupportInitialize)numEcirca).BeginInit();
			((System.ComponentModel.ISupportInitialize)numE).BeginInit();
			((System.ComponentModel.ISupportInitialize)numE1).BeginInit();
			((System.ComponentModel.ISupportInitialize)numE2).BeginInit();
			boxDistances.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)numFieldWidth).BeginInit();
			((System.ComponentModel.ISupportInitialize)numDist2).BeginInit();
			((System.ComponentModel.ISupportInitialize)numDist1).BeginInit();
			boxBorder.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)ultraTabControl1).BeginInit();
			ultraTabControl1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this).BeginInit();
			SuspendLayout();
			// 
			// ultraTabPageControl1
			// 
			ultraTabPageControl1.Controls.Add(numCntBarsFix);
			ultraTabPageControl1.Controls.Add(label1);
			ultraTabPageControl1.Controls.Add(groupBox1);
			ultraTabPageControl1.Controls.Add(lbFixDist);
			ultraTabPageControl1.Controls.Add(numEFix);
			resources.ApplyResources(ultraTabPageControl1, "ultraTabPageControl1");
			ultraTabPageControl1.Name = "ultraTabPageControl1";
			// 
			// numCntBarsFix
			// 
			numCntBarsFix.BackColor = System.Drawing.Color.Transparent;
			numCntBarsFix.Editable = false;
			numCntBarsFix.LabelWidth = 24;
			resources.ApplyResources(numCntBarsFix, "numCntBarsFix");
			numCntBarsFix.Name = "numCntBarsFix";
			// 
			// label1
			// 
			resources.ApplyResources(label1, "label1");
			label1.Name = "label1";
			// 
			// groupBox1
			// 
			groupBox1.Controls.Add(radioDividePoint);
			resources.ApplyResources(groupBox1, "groupBox1");
			groupBox1.Name = "groupBox1";
			groupBox1.TabStop = false;
			// 
			// radioDividePoint
			// 
			radioDividePoint.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem1.DataValue = "Default Item";
			resources.ApplyResources(valueListItem1, "valueListItem1");
			valueListItem1.ForceApplyResources = "";
			valueListItem2.DataValue = "ValueListItem1";
			resources.ApplyResources(valueListItem2, "valueListItem2");
			valueListItem2.ForceApplyResources = "";
			valueListItem3.DataValue = "ValueListItem2";
			resources.ApplyResources(valueListItem3, "valueListItem3");
			valueListItem3.ForceApplyResources = "";
			radioDividePoint.Items.AddRange(new[] { valueListItem1, valueListItem2, valueListItem3 });
			radioDividePoint.ItemSpacingVertical = 3;
			resources.ApplyResources(radioDividePoint, "radioDividePoint");
			radioDividePoint.Name = "radioDividePoint";
			// 
			// lbFixDist
			// 
			resources.ApplyResources(lbFixDist, "lbFixDist");
			lbFixDist.Name = "lbFixDist";
			// 
			// numEFix
			// 
			numEFix.BackColor = System.Drawing.Color.Transparent;
			numEFix.LabelWidth = 24;
			resources.ApplyResources(numEFix, "numEFix");
			numEFix.Name = "numEFix";
			numEFix.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// ultraTabPageControl2
			// 
			ultraTabPageControl2.Controls.Add(numCntBars);
			ultraTabPageControl2.Controls.Add(lbCircaDist);
			ultraTabPageControl2.Controls.Add(lbCntBars);
			ultraTabPageControl2.Controls.Add(numEcirca);
			ultraTabPageControl2.Controls.Add(numE);
			ultraTabPageControl2.Controls.Add(lbBorderDist1);
			ultraTabPageControl2.Controls.Add(lbDistance);
			ultraTabPageControl2.Controls.Add(numE1);
			ultraTabPageControl2.Controls.Add(chkUseBorderMeasures);
			ultraTabPageControl2.Controls.Add(lbBorderDist2);
			ultraTabPageControl2.Controls.Add(numE2);
			resources.ApplyResources(ultraTabPageControl2, "ultraTabPageControl2");
			ultraTabPageControl2.Name = "ultraTabPageControl2";
			// 
			// numCntBars
			// 
			numCntBars.BackColor = System.Drawing.Color.Transparent;
			numCntBars.LabelWidth = 24;
			resources.ApplyResources(numCntBars, "numCntBars");
			numCntBars.Name = "numCntBars";
			numCntBars.ValueChanged += numCntBars_ValueChanged;
			// 
			// lbCircaDist
			// 
			resources.ApplyResources(lbCircaDist, "lbCircaDist");
			lbCircaDist.Name = "lbCircaDist";
			// 
			// lbCntBars
			// 
			resources.ApplyResources(lbCntBars, "lbCntBars");
			lbCntBars.Name = "lbCntBars";
			// 
			// numEcirca
			// 
			numEcirca.BackColor = System.Drawing.Color.Transparent;
			numEcirca.LabelWidth = 24;
			resources.ApplyResources(numEcirca, "numEcirca");
			numEcirca.Name = "numEcirca";
			numEcirca.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// numE
			// 
			numE.BackColor = System.Drawing.Color.Transparent;
			numE.LabelWidth = 24;
			resources.ApplyResources(numE, "numE");
			numE.Name = "numE";
			numE.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lbBorderDist1
			// 
			resources.ApplyResources(lbBorderDist1, "lbBorderDist1");
			lbBorderDist1.Name = "lbBorderDist1";
			// 
			// lbDistance
			// 
			resources.ApplyResources(lbDistance, "lbDistance");
			lbDistance.Name = "lbDistance";
			// 
			// numE1
			// 
			numE1.BackColor = System.Drawing.Color.Transparent;
			numE1.LabelWidth = 24;
			resources.ApplyResources(numE1, "numE1");
			numE1.Name = "numE1";
			numE1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// chkUseBorderMeasures
			// 
			resources.ApplyResources(chkUseBorderMeasures, "chkUseBorderMeasures");
			chkUseBorderMeasures.Name = "chkUseBorderMeasures";
			chkUseBorderMeasures.UseVisualStyleBackColor = true;
			// 
			// lbBorderDist2
			// 
			resources.ApplyResources(lbBorderDist2, "lbBorderDist2");
			lbBorderDist2.Name = "lbBorderDist2";
			// 
			// numE2
			// 
			numE2.BackColor = System.Drawing.Color.Transparent;
			numE2.LabelWidth = 24;
			resources.ApplyResources(numE2, "numE2");
			numE2.Name = "numE2";
			numE2.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// boxDistances
			// 
			boxDistances.Controls.Add(numFieldWidth);
			boxDistances.Controls.Add(lbFieldWidth);
			boxDistances.Controls.Add(numDist2);
			boxDistances.Controls.Add(lbDisP1);
			boxDistances.Controls.Add(lbTrussEcirca);
			boxDistances.Controls.Add(numDist1);
			resources.ApplyResources(boxDistances, "boxDistances");
			boxDistances.Name = "boxDistances";
			boxDistances.TabStop = false;
			// 
			// numFieldWidth
			// 
			numFieldWidth.BackColor = System.Drawing.Color.Transparent;
			numFieldWidth.LabelWidth = 24;
			resources.ApplyResources(numFieldWidth, "numFieldWidth");
			numFieldWidth.Name = "numFieldWidth";
			numFieldWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lbFieldWidth
			// 
			resources.ApplyResources(lbFieldWidth, "lbFieldWidth");
			lbFieldWidth.Name = "lbFieldWidth";
			// 
			// numDist2
			// 
			numDist2.BackColor = System.Drawing.Color.Transparent;
			numDist2.LabelWidth = 24;
			resources.ApplyResources(numDist2, "numDist2");
			numDist2.MaxValue = 1000d;
			numDist2.MinValue = -1000d;
			numDist2.Name = "numDist2";
			numDist2.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lbDisP1
			// 
			resources.ApplyResources(lbDisP1, "lbDisP1");
			lbDisP1.Name = "lbDisP1";
			// 
			// lbTrussEcirca
			// 
			resources.ApplyResources(lbTrussEcirca, "lbTrussEcirca");
			lbTrussEcirca.Name = "lbTrussEcirca";
			// 
			// numDist1
			// 
			numDist1.BackColor = System.Drawing.Color.Transparent;
			numDist1.LabelWidth = 24;
			resources.ApplyResources(numDist1, "numDist1");
			numDist1.MaxValue = 1000d;
			numDist1.MinValue = -1000d;
			numDist1.Name = "numDist1";
			numDist1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// boxBorder
			// 
			boxBorder.Controls.Add(chkBar2);
			boxBorder.Controls.Add(chkBar1);
			resources.ApplyResources(boxBorder, "boxBorder");
			boxBorder.Name = "boxBorder";
			boxBorder.TabStop = false;
			// 
			// chkBar2
			// 
			resources.ApplyResources(chkBar2, "chkBar2");
			chkBar2.Name = "chkBar2";
			chkBar2.UseVisualStyleBackColor = true;
			// 
			// chkBar1
			// 
			resources.ApplyResources(chkBar1, "chkBar1");
			chkBar1.Name = "chkBar1";
			chkBar1.UseVisualStyleBackColor = true;
			// 
			// chkManuelDivide
			// 
			resources.ApplyResources(chkManuelDivide, "chkManuelDivide");
			chkManuelDivide.Name = "chkManuelDivide";
			chkManuelDivide.UseVisualStyleBackColor = true;
			// 
			// chkManuelEleOverride
			// 
			resources.ApplyResources(chkManuelEleOverride, "chkManuelEleOverride");
			chkManuelEleOverride.Name = "chkManuelEleOverride";
			chkManuelEleOverride.UseVisualStyleBackColor = true;
			// 
			// ultraTabControl1
			// 
			ultraTabControl1.Controls.Add(ultraTabSharedControlsPage1);
			ultraTabControl1.Controls.Add(ultraTabPageControl1);
			ultraTabControl1.Controls.Add(ultraTabPageControl2);
			resources.ApplyResources(ultraTabControl1, "ultraTabControl1");
			ultraTabControl1.Name = "ultraTabControl1";
			ultraTabControl1.SharedControlsPage = ultraTabSharedControlsPage1;
			ultraTabControl1.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Office2003;
			ultraTab1.TabPage = ultraTabPageControl1;
			resources.ApplyResources(ultraTab1, "ultraTab1");
			ultraTab1.ForceApplyResources = "";
			ultraTab2.TabPage = ultraTabPageControl2;
			resources.ApplyResources(ultraTab2, "ultraTab2");
			ultraTab2.ForceApplyResources = "";
			ultraTabControl1.Tabs.AddRange(new[] { ultraTab1, ultraTab2 });
			ultraTabControl1.SelectedTabChanged += ultraTabControl1_SelectedTabChanged;
			// 
			// ultraTabSharedControlsPage1
			// 
			resources.ApplyResources(ultraTabSharedControlsPage1, "ultraTabSharedControlsPage1");
			ultraTabSharedControlsPage1.Name = "ultraTabSharedControlsPage1";
			// 
			// BeamAreaDividePage
			// 
			resources.ApplyResources(this, "$this");
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			Controls.Add(ultraTabControl1);
			Controls.Add(chkManuelEleOverride);
			Controls.Add(chkManuelDivide);
			Controls.Add(boxBorder);
			Controls.Add(boxDistances);
			Name = "BeamAreaDividePage";
			ultraTabPageControl1.ResumeLayout(false);
			ultraTabPageControl1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)numCntBarsFix).EndInit();
			groupBox1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)radioDividePoint).EndInit();
			((System.ComponentModel.ISupportInitialize)numEFix).EndInit();
			ultraTabPageControl2.ResumeLayout(false);
			ultraTabPageControl2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)numCntBars).EndInit();
			((System.ComponentModel.ISupportInitialize)numEcirca).EndInit();
			((System.ComponentModel.ISupportInitialize)numE).EndInit();
			((System.ComponentModel.ISupportInitialize)numE1).EndInit();
			((System.ComponentModel.ISupportInitialize)numE2).EndInit();
			boxDistances.ResumeLayout(false);
			boxDistances.PerformLayout();
			((System.ComponentModel.ISupportInitialize)numFieldWidth).EndInit();
			((System.ComponentModel.ISupportInitialize)numDist2).EndInit();
			((System.ComponentModel.ISupportInitialize)numDist1).EndInit();
			boxBorder.ResumeLayout(false);
			boxBorder.PerformLayout();
			((System.ComponentModel.ISupportInitialize)ultraTabControl1).EndInit();
			ultraTabControl1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this).EndInit();
			ResumeLayout(false);
			PerformLayout();
		}
	}
}
