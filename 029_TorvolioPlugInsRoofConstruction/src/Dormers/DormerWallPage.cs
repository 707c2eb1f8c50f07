/*
 * Dialog page that controls which walls of a dormer are created, how the front wall is supported,
 * and whether the front and side walls show in the 2D view. UpdateDialogData moves values between
 * DormerBaseProperties and the check boxes and option set, in either direction. It holds the
 * shared updatingDialogData flag while it works, and that flag also silences OnControlChanged, so
 * values set by code are not reported as edits. The three property buttons go through
 * ShowWallProperties, which opens a modeless list dialog on the chosen wall's properties, taken
 * either from the parent dormer or from defaults.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Infragistics.Win.UltraWinEditors;
using Torvolio.PrilaZo;
using NineRays.Decompiler;


namespace Torvolio.PlugIns.RoofConstruction.Dormers
{
    [NotDecompile]
    public class DormerWallPage : CyUserDialogPage {
		#region ----------------------------Fields----------------------------
		private Button btnFrontWallProps;
		private GroupBox grpFrontWall;
		private CheckBox chkCreateFrontWall;
		private GroupBox grpLeftWall;
		private Button btnLeftWallProps;
		private CheckBox chkCreateLeftWall;
		private GroupBox grpRightWall;
		private Button btnRightWallProps;
		private CheckBox chkCreateRightWall;
		private GroupBox grpSupportingType;
		private UltraOptionSet optSupportingType;
		private GroupBox grp2dView;
		private CheckBox chkHideFrontWall;
		private CheckBox chkShowSideWalls;
		private readonly Container components;
		#endregion Fields -----------------------------------------------------

		#region ----------------------------Constructors------------------------
		public DormerWallPage() {
			this.InitializeComponent();
		}
		#endregion //Constructors ---------------------------------------------

		#region ----------------------------Methods---------------------------
		protected override void Dispose(bool disposing) {
			if (disposing && this.components != null) {
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData) {
			if (this.updatingDialogData == true) {
				return UpdateDialogDataResult.NoChangesDone;
			}
			// Checked before the flag is set, so returning here leaves updatingDialogData
			// unchanged.
			DormerBaseProperties pr = this.Data as DormerBaseProperties;
			if (pr == null) {
				return UpdateDialogDataResult.InputDataIsNull;
			}
			// Set before any control is touched: assigning Checked or CheckedIndex raises the
			// change events, and OnControlChanged must see the flag to stay quiet.
			this.updatingDialogData = true;
			UpdateDialogDataResult result = UpdateDialogDataResult.DataDisplayed;
			try {
				if (updateDialogData == false) {
					// With no wall info the create box stays disabled, while the group and
					// properties button are enabled only when pr.Parent is null, so default wall
					// properties stay reachable.
					if (pr.SecFront?.WallInfo == null) {
						this.grpFrontWall.Enabled = (pr.Parent == null);
						this.chkCreateFrontWall.Enabled = false;
						this.btnFrontWallProps.Enabled = (pr.Parent == null);

						this.grpSupportingType.Enabled = false;
						this.optSupportingType.Enabled = false;
					}
					else {
						this.chkCreateFrontWall.Checked = pr.SecFront.WallInfo.Create;
						// Values other than the two corners leave CheckedIndex as it was.
						switch (pr.SecFront.WallInfo.SupportingPointType) {
							case eSupportingPoint.OuterCorner:
								this.optSupportingType.CheckedIndex = 0;
								break;
							case eSupportingPoint.InnerCorner:
								this.optSupportingType.CheckedIndex = 1;
								break;
						}
					}
					if (pr.SecLeft?.WallInfo == null) {
						this.grpLeftWall.Enabled = (pr.Parent == null);
						this.chkCreateLeftWall.Enabled = false;
						this.btnLeftWallProps.Enabled = (pr.Parent == null);
					}
					else {
						this.chkCreateLeftWall.Checked = pr.SecLeft.WallInfo.Create;
					}
					if (pr.SecRight == null || pr.SecRight.WallInfo == null) {
						this.grpRightWall.Enabled = (pr.Parent == null);
						this.chkCreateRightWall.Enabled = false;
						this.btnRightWallProps.Enabled = (pr.Parent == null);
					}
					else {
						this.chkCreateRightWall.Checked = pr.SecRight.WallInfo.Create;
					}
					this.chkHideFrontWall.Checked = pr.ShowFrontWall;
					this.chkShowSideWalls.Checked = pr.ShowSideWalls;
				}
				else {
					if (pr.SecFront?.WallInfo != null) pr.SecFront.WallInfo.Create = this.chkCreateFrontWall.Checked;
					if (pr.SecLeft?.WallInfo != null) pr.SecLeft.WallInfo.Create = this.chkCreateLeftWall.Checked;
					if (pr.SecRight?.WallInfo != null) pr.SecRight.WallInfo.Create = this.chkCreateRightWall.Checked;
					pr.ShowSideWalls = this.chkShowSideWalls.Checked;
					pr.ShowFrontWall = this.chkHideFrontWall.Checked;
					// Without front wall info the selector is -1, which matches no case, so
					// SupportingPointType is untouched. Index 0 maps to OuterCorner and index 1 to
					// InnerCorner, mirroring the display branch.
					switch (pr.SecFront?.WallInfo != null ? this.optSupportingType.CheckedIndex : -1) {
						case 0:
							pr.SecFront.WallInfo.SupportingPointType = eSupportingPoint.OuterCorner;
							break;
						case 1:
							pr.SecFront.WallInfo.SupportingPointType = eSupportingPoint.InnerCorner;
							break;
					}
					result = UpdateDialogDataResult.DataChanged;
				}
			}
			catch (Exception ex) {
				Logging.Log(this, nameof(UpdateDialogData) + "(bool)", ex, LoggingType.Error);
			}
			finally {
				this.updatingDialogData = false;
			}
			return result;
		}

		private void OnControlChanged(object sender, EventArgs e) {
			if (this.updatingDialogData == true) {
				return;
			}
			this.OnDialogPageChanged(sender, e);
		}

		private void btnFrontWallProps_Click(object sender, EventArgs e) {
			this.ShowWallProperties(WallLocation.Front);
		}

		private void btnLeftWallProps_Click(object sender, EventArgs e) {
			this.ShowWallProperties(WallLocation.Left);
		}

		private void btnRightWallProps_Click(object sender, EventArgs e) {
			this.ShowWallProperties(WallLocation.Right);
		}

		/// <summary>
		/// Without a parent BaseDormer, defaults are looked up by the page's object type and the
		/// wall's sub type. With a parent, that dormer's own property objects are used, but only
		/// when its front wall properties and front wall layout properties are both present, even
		/// for the left or right wall.
		/// </summary>
		private void ShowWallProperties(WallLocation type) {
			DormerBaseProperties pr = this.Data as DormerBaseProperties;
			if (pr != null) {
				BasePropertiesCollList coll = new BasePropertiesCollList(null, 2);
				BaseWallProperties wlProps = null;
				BaseLayoutProperties wlLayoutProps = null;
				BaseDormer di = pr.Parent as BaseDormer;
				if (di == null) {
                    wlProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(pr.BaseObjectType, BaseDormer.WallSubType(type), typeof(BaseWallProperties)) as BaseWallProperties;
					wlLayoutProps = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(pr.BaseObjectType, BaseDormer.WallSubType(type), typeof(BaseLayoutProperties)) as BaseLayoutProperties;
				}
				else {
					if (di.FrontWallProps != null && di.FrontWallLayoutProps != null) {
						switch (type) {
							case WallLocation.Front:
								wlProps = di.FrontWallProps;
								wlLayoutProps = di.FrontWallLayoutProps;
								break;
							case WallLocation.Left:
								wlProps = di.LeftWallProps;
								wlLayoutProps = di.LeftWallLayoutProps;
								break;
							case WallLocation.Right:
								wlProps = di.RightWallProps;
								wlLayoutProps = di.RightWallLayoutProps;
								break;
						}
					}
				}
				if (wlProps != null) {
					coll.Add(wlProps);
				}
				if (wlLayoutProps != null) {
					coll.Add(wlLayoutProps);
				}
				// Neither object was found, so no dialog is opened.
				if (coll.Count == 0) {
					return;
				}
				CyListDialog ptrDlg = new CyListDialog(DialogCreateFlags.CreateListFromList | DialogCreateFlags.CreateForm_Modeless |
					DialogCreateFlags.SourceStyleBrowse | DialogCreateFlags.ImageStyleNormal | DialogCreateFlags.PlacementOnCloseWithSwitch);
				ptrDlg.ShowDialog(this, coll);
			}
		}

		/// <summary>
		/// The two option items are added in the order that gives CheckedIndex 0 and 1 in
		/// UpdateDialogData; every check box and the option set share OnControlChanged.
		/// </summary>
		private void InitializeComponent() {
			ComponentResourceManager resources = new ComponentResourceManager(typeof(DormerWallPage));
			Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
			this.btnFrontWallProps = new Button();
			this.grpFrontWall = new GroupBox();
			this.chkCreateFrontWall = new CheckBox();
			this.grpSupportingType = new GroupBox();
			this.optSupportingType = new UltraOptionSet();
			this.grpLeftWall = new GroupBox();
			this.btnLeftWallProps = new Button();
			this.chkCreateLeftWall = new CheckBox();
			this.grpRightWall = new GroupBox();
			this.btnRightWallProps = new Button();
			this.chkCreateRightWall = new CheckBox();
			this.grp2dView = new GroupBox();
			this.chkHideFrontWall = new CheckBox();
			this.chkShowSideWalls = new CheckBox();
			this.grpFrontWall.SuspendLayout();
			this.grpSupportingType.SuspendLayout();
			((ISupportInitialize)this.optSupportingType).BeginInit();
			this.grpLeftWall.SuspendLayout();
			this.grpRightWall.SuspendLayout();
			this.grp2dView.SuspendLayout();
			((ISupportInitialize)this).BeginInit();
			base.SuspendLayout();
			resources.ApplyResources(this.btnFrontWallProps, "btnFrontWallProps");
			this.btnFrontWallProps.Name = "btnFrontWallProps";
			this.btnFrontWallProps.Click += new EventHandler(this.btnFrontWallProps_Click);
			this.grpFrontWall.Controls.Add(this.btnFrontWallProps);
			this.grpFrontWall.Controls.Add(this.chkCreateFrontWall);
			this.grpFrontWall.Controls.Add(this.grpSupportingType);
			resources.ApplyResources(this.grpFrontWall, "grpFrontWall");
			this.grpFrontWall.Name = "grpFrontWall";
			this.grpFrontWall.TabStop = false;
			resources.ApplyResources(this.chkCreateFrontWall, "chkCreateFrontWall");
			this.chkCreateFrontWall.Name = "chkCreateFrontWall";
			this.chkCreateFrontWall.CheckedChanged += new EventHandler(this.OnControlChanged);
			this.grpSupportingType.Controls.Add(this.optSupportingType);
			resources.ApplyResources(this.grpSupportingType, "grpSupportingType");
			this.grpSupportingType.Name = "grpSupportingType";
			this.grpSupportingType.TabStop = false;
			this.optSupportingType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			this.optSupportingType.ItemOrigin = new System.Drawing.Point(0, 4);
			valueListItem1.DataValue = "Default Item";
			resources.ApplyResources(valueListItem1, "valueListItem1");
			valueListItem1.ForceApplyResources = "";
			valueListItem2.DataValue = "";
			resources.ApplyResources(valueListItem2, "valueListItem2");
			valueListItem2.ForceApplyResources = "";
			this.optSupportingType.Items.AddRange(new Infragistics.Win.ValueListItem[] { valueListItem1, valueListItem2 });
			this.optSupportingType.ItemSpacingVertical = 2;
			resources.ApplyResources(this.optSupportingType, "optSupportingType");
			this.optSupportingType.Name = "optSupportingType";
			this.optSupportingType.UseFlatMode = Infragistics.Win.DefaultableBoolean.True;
			this.optSupportingType.ValueChanged += new EventHandler(this.OnControlChanged);
			this.grpLeftWall.Controls.Add(this.btnLeftWallProps);
			this.grpLeftWall.Controls.Add(this.chkCreateLeftWall);
			resources.ApplyResources(this.grpLeftWall, "grpLeftWall");
			this.grpLeftWall.Name = "grpLeftWall";
			this.grpLeftWall.TabStop = false;
			resources.ApplyResources(this.btnLeftWallProps, "btnLeftWallProps");
			this.btnLeftWallProps.Name = "btnLeftWallProps";
			this.btnLeftWallProps.Click += new EventHandler(this.btnLeftWallProps_Click);
			resources.ApplyResources(this.chkCreateLeftWall, "chkCreateLeftWall");
			this.chkCreateLeftWall.Name = "chkCreateLeftWall";
			this.chkCreateLeftWall.CheckedChanged += new EventHandler(this.OnControlChanged);
			this.grpRightWall.Controls.Add(this.btnRightWallProps);
			this.grpRightWall.Controls.Add(this.chkCreateRightWall);
			resources.ApplyResources(this.grpRightWall, "grpRightWall");
			this.grpRightWall.Name = "grpRightWall";
			this.grpRightWall.TabStop = false;
			resources.ApplyResources(this.btnRightWallProps, "btnRightWallProps");
			this.btnRightWallProps.Name = "btnRightWallProps";
			this.btnRightWallProps.Click += new EventHandler(this.btnRightWallProps_Click);
			resources.ApplyResources(this.chkCreateRightWall, "chkCreateRightWall");
			this.chkCreateRightWall.Name = "chkCreateRightWall";
			this.chkCreateRightWall.CheckedChanged += new EventHandler(this.OnControlChanged);
			this.grp2dView.Controls.Add(this.chkHideFrontWall);
			this.grp2dView.Controls.Add(this.chkShowSideWalls);
			resources.ApplyResources(this.grp2dView, "grp2dView");
			this.grp2dView.Name = "grp2dView";
			this.grp2dView.TabStop = false;
			resources.ApplyResources(this.chkHideFrontWall, "chkHideFrontWall");
			this.chkHideFrontWall.Name = "chkHideFrontWall";
			this.chkHideFrontWall.CheckedChanged += new EventHandler(this.OnControlChanged);
			resources.ApplyResources(this.chkShowSideWalls, "chkShowSideWalls");
			this.chkShowSideWalls.Name = "chkShowSideWalls";
			this.chkShowSideWalls.CheckedChanged += new EventHandler(this.OnControlChanged);
			base.Controls.Add(this.grp2dView);
			base.Controls.Add(this.grpFrontWall);
			base.Controls.Add(this.grpLeftWall);
			base.Controls.Add(this.grpRightWall);
			base.Name = "DormerWallPage";
			resources.ApplyResources(this, "$this");
			this.grpFrontWall.ResumeLayout(false);
			this.grpSupportingType.ResumeLayout(false);
			((ISupportInitialize)this.optSupportingType).EndInit();
			this.grpLeftWall.ResumeLayout(false);
			this.grpRightWall.ResumeLayout(false);
			this.grp2dView.ResumeLayout(false);
			((ISupportInitialize)this).EndInit();
			base.ResumeLayout(false);
		}
		#endregion // Methods
	}
}
