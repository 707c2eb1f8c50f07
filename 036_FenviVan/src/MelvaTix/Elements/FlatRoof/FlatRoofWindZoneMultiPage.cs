/*
 * A dialog page for a flat roof's wind zone settings, shown one contour edge at a time beside a
 * preview drawing. On load it takes a copy of the parent flat roof from CloneUndo, finds the first
 * wind zone child inside it, and hands that child to the preview control. UpdateDialogData works
 * in both directions: false fills the editors from the properties, and true writes the editors
 * back, recomputes the effect widths, copies the properties into the copy, rebuilds it and
 * redraws. The updatingDialogData flag stops control events that fire while the page is setting
 * values from starting another update. Each time the page is activated, it first pulls the height
 * and overhangs from sibling flat roof pages.
 */
namespace FenviVan.MelvaTix.Elements.FlatRoof
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyGUI.Sketches;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CaltaRa.Elements;
    using FenviVan.MelvaTix.Elements.Roof;

    public class FlatRoofWindZoneMultiPage : CyUserDialogPage
	{
		public FlatRoofWindZoneMultiPage()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Works on the object returned by CloneUndo, not on the parent roof, so RebuildTree and
		/// redraws for the preview change only this copy.
		/// </summary>
		private FlatRoofElement      drawControl=null;
		/// <summary>
		/// The first wind zone child of the copy. Its RoofSurface points define the edges that the
		/// page steps through.
		/// </summary>
		private FlatRoofWindZoneElement drawPath=null;
		private FlatRoofWindZonePreviewCrtl previewCrtl = null;
		/// <summary>
		/// Index of the edge currently shown. It runs from point markedContourPt to the next point,
		/// wrapping from the last point back to the first.
		/// </summary>
		private int    markedContourPt=0;

		private void FlatRoofWindZoneViewPanel_Load(object sender, EventArgs e)
		{
			try
			{
				previewCrtl = new FlatRoofWindZonePreviewCrtl();
				previewCrtl.Dock = DockStyle.Fill;
				previewCrtl.BackColor = Color.White;
				previewCrtl.BorderStyle = BorderStyle.FixedSingle;
				previewCrtl.Name = "windZonePreviewCrtl1";
				previewPanel.Controls.Add(previewCrtl);

				FlatRoofWindZoneProperties rod = this.Data as FlatRoofWindZoneProperties;
				if(rod==null)
					return;
				FlatRoofElement rc=null;
				FlatRoofWindZoneElement el = this.Data.Parent as FlatRoofWindZoneElement;
				if(el!=null)
					rc = el.FindParent(typeof(FlatRoofElement)) as FlatRoofElement;
				else
					rc = this.Data.Parent as FlatRoofElement;
				if(rc==null)
					return;
				
				drawControl = rc.CloneUndo() as FlatRoofElement;
				lbWarning.Visible = false;
				// CalcPitch is in radians and is converted to degrees. The warning shows from 5°
				// up, with a 0.0001 tolerance, so 4.99995° also shows it.
				if(drawControl!=null && drawControl.FlatRoofProps.CalcPitch()*180/Math.PI>=(5-0.0001))
					lbWarning.Visible = true;
				BaseObjectCollList objs = drawControl.FindChildren(typeof(FlatRoofWindZoneElement),true);
				drawPath = null;
				// Without a wind zone child, drawPath stays null, the preview gets no draw
				// manager, and the previous and next buttons do nothing.
				if(objs.Count>0)
				{
					drawPath = objs[0] as FlatRoofWindZoneElement;
					previewCrtl.SetDrawManager(drawPath,rod,markedContourPt);
					previewCrtl.CreateDrawing(true);
				}
			}
			catch
			{
			}
		}

		private void ultraTabControl1_SelectedTabChanged(object sender, Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs e)
		{
			try
			{
				FlatRoofWindZoneProperties rod = this.Data as FlatRoofWindZoneProperties;
			}
			catch
			{
			}
			// Writes the editors back so that CalcMethod follows the newly selected tab.
			UpdateDialogData(true);
		}

		public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
			try
			{
				// Syncs from the sibling pages before the editors are refilled, so they show the
				// updated MaxH and redrawn roof.
				UpdateChildConnections();
			}
			catch
			{
			}
			base.OnPageActivated (sender, psea);

			UpdateDialogData(false);
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			try
			{
				FlatRoofWindZoneProperties rod = this.Data as FlatRoofWindZoneProperties;
				if(rod!=null)
				{
					// Setting the flag stops the SelectedTabChanged handler from writing editor
					// values into rod while the stored method selects its tab. The previous value
					// is restored afterwards.
					bool udd = this.updatingDialogData;
					this.updatingDialogData=true;
					try
					{
						// Any other CalcMethod leaves the current tab selected.
						switch(rod.CalcMethod)
						{
							case eWindZoneCalcMethod.eDIN1055:
							{
								this.ultraTabControl1.SelectedTab = this.ultraTabControl1.Tabs[0];
								break;
							}
							case eWindZoneCalcMethod.eRuscheweyhSolar:
							{
								this.ultraTabControl1.SelectedTab = this.ultraTabControl1.Tabs[1];
								break;
							}
						}
					}
					catch
					{
					}
					this.updatingDialogData = udd;
				}
			}
			catch
			{
			}
			base.OnInitDialogPage (sender, e);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			try
			{
				FlatRoofWindZoneProperties rod = this.Data as FlatRoofWindZoneProperties;
				if(rod==null)
					return UpdateDialogDataResult.eNothingChanged;
				// Guard against re-entry. Editors changed below can raise events that call back
				// into this method.
				if(updatingDialogData)
					return UpdateDialogDataResult.eNothingChanged;

				updatingDialogData=true;
				UpdateDialogDataResult res;
				// Settings for the marked edge. Width, effect width and the criterion label all
				// refer to it.
				WindZoneItem item = rod[markedContourPt];			// only for view
				if(updateDialogData==false)
				{
					cbAutomatic.Checked = rod.Automatic;
					numH.Value = rod.MaxH;
					numSolarPlantHeight.Value = rod.SolarPlantHight;
					num2xH.Value = rod.MaxH*2;
					numB0.Value = item.Width_0;
					numE0.Value = item.EffectWidth_0;
				
					try
					{
						if(drawPath!=null && drawPath.RoofSurface!=null)
						{
							int count = drawPath.RoofSurface.Points.Count;
							int index = markedContourPt;
							// Closes the contour: with 4 points, edge 3 runs from point 3 back to
							// point 0.
							int indexNext = (index+1)%count;
							
							Vector3 vec = drawPath.RoofSurface.Points[indexNext]-drawPath.RoofSurface.Points[index];
							// z is dropped, so the length shown is measured in plan.
							vec.z = 0;
							numCurrLength.Value = vec.Length;
						}
					}
					catch
					{
					}

					res = UpdateDialogDataResult.eOk_updateView;
				}
				else
				{
					rod.Automatic = cbAutomatic.Checked;
					rod.MaxH = numH.Value;
					// In automatic mode both widths come from the item's local coordinate system:
					// the first side gives Width_0, the next side gives Width_90. In manual mode
					// only Width_0 is taken from numB0.
					if(rod.Automatic==true)
					{
						try
						{
						Vector2 vec0 = item.LocalCoordSys.Points[1]-item.LocalCoordSys.Points[0];
						Vector2 vec90 = item.LocalCoordSys.Points[2]-item.LocalCoordSys.Points[1];
						item.Width_0 = vec0.Length;
						item.Width_90= vec90.Length;
						}
						catch
						{
						}
					}
					else
						item.Width_0 = numB0.Value;
					// Both effect widths are recomputed from MaxH on every write-back, including
					// Width_90, which no editor sets.
					item.EffectWidth_0 = RoofWindZoneElement.CalcEffectWidth(rod.MaxH,item.Width_0);
					item.EffectWidth_90= RoofWindZoneElement.CalcEffectWidth(rod.MaxH,item.Width_90);
					numE0.Value = item.EffectWidth_0;

					if(ultraTabControl1.ActiveTab!=null)
					{
						switch(ultraTabControl1.SelectedTab.Index)
						{
							// Tab 1 selects the solar method and takes its plant height. Any other
							// tab selects DIN1055 and leaves SolarPlantHight unchanged.
							case 1:
							{
								rod.CalcMethod = eWindZoneCalcMethod.eRuscheweyhSolar;
								rod.SolarPlantHight = numSolarPlantHeight.Value;
								break;
							}
							default:
							{
								rod.CalcMethod = eWindZoneCalcMethod.eDIN1055;
						
								break;
							}
						}
					}

					if(drawControl!=null)
					{
						drawControl.WindZoneProps.CopyValuesFrom(rod);
						drawControl.RebuildTree(null, null);
						previewCrtl.CreateDrawing(false);
					}
					res = UpdateDialogDataResult.eOk_updateModel;
				}
				// Compares b with 2h using a 0.0001 tolerance. For example, h = 5 and b = 8 gives
				// "b < 2*h => e = b".
				if(Math.Abs(rod.MaxH*2-item.Width_0)<0.0001)
					lbCrit0.Text = "b gleich 2*h";
				else if(item.Width_0<(2*rod.MaxH))
					lbCrit0.Text = "b < 2*h  =>  e = b";
				else 
					lbCrit0.Text = "2*h < b  =>  e = 2*h";

				this.numH.Enabled = true;
				this.num2xH.Enabled = false;
				this.numB0.Enabled = !rod.Automatic;
				this.numE0.Enabled = false;

				this.numBorderWidth.Editable = false;
				// Read-only and derived: a plant height of 2 shows 3.
				this.numBorderWidth.Value = rod.SolarPlantHight*3/2;

				updatingDialogData=false;
				return res;
			}
			catch
			{
				// Clears the flag after a failure so that later updates are not blocked for good.
				updatingDialogData=false;
			}
			return UpdateDialogDataResult.eNothingChanged;
		}

		/// <summary>
		/// For every other page whose Data is FlatRoofProperties, raises MaxH to the z of that
		/// page's first contour point; it never lowers it. It also compares the overhangs. Any
		/// change copies the source into the roof copy, rebuilds it, redraws and refills the
		/// editors. Exceptions here reach OnPageActivated, which ignores them.
		/// </summary>
		private void UpdateChildConnections()
		{
			BasePropertiesCollList bols = new BasePropertiesCollList();
			foreach(CyPageNode node in this.PageNode.DialogPageContainer.PageNodes)
			{
				if(this==node.DialogPage)
					continue;

				FlatRoofProperties srcFrod = node.DialogPage.Data as FlatRoofProperties;
				if(srcFrod==null)
					continue;
				bool changed = false;
				try
				{
					double h2 = srcFrod.Contour.Points[0].z;
					FlatRoofWindZoneProperties wzProps = this.Data as FlatRoofWindZoneProperties;
					if(wzProps.MaxH<h2)
					{
						wzProps.MaxH=h2;
						changed=true;
					}
				}
				catch
				{
				}

				FlatRoofProperties frod = drawControl.FlatRoofProps;
				// Stops at the first overhang that differs by more than 0.0001. Only indices up to
				// the source list's length are compared.
				for(int i=0; i<srcFrod.OverhangList.Length && changed==false; i++)
				{
					if(Math.Abs(srcFrod.OverhangList[i]-frod.OverhangList[i])>0.0001)
						changed=true;
				}
				if(changed==true)
				{
					drawControl.FlatRoofProps.CopyValuesFrom(srcFrod);
					drawControl.RebuildTree(null, null);
					this.previewCrtl.CreateDrawing(true);

					this.UpdateDialogData(false);
				}
			}
		}

		private void wcBtPrev_Click(object sender, EventArgs e)
		{
			bool udd = this.updatingDialogData;
			try
			{
				if(updatingDialogData==true)
					return;
				if(drawPath==null || drawPath.RoofSurface==null)
					return;
				FlatRoofWindZoneProperties rod = this.Data as FlatRoofWindZoneProperties;
				// Steps back one edge, wrapping from edge 0 to the last point's index.
				int index = markedContourPt-1;
				if(index<0)
					index = drawPath.RoofSurface.Points.Count-1;
				markedContourPt=index;
				this.UpdateDialogData(false);
				previewCrtl.SetDrawManager(drawPath,rod,markedContourPt);
				previewCrtl.CreateDrawing(true);
			}
			finally
			{
				// The flag is restored even on an early return, so navigation never leaves it
				// changed.
				this.updatingDialogData = udd;
			}
		}

		private void wcBtNext_Click(object sender, EventArgs e)
		{
			bool udd = this.updatingDialogData;
			try
			{
				if(updatingDialogData==true)
					return;
				if(drawPath==null || drawPath.RoofSurface==null)
					return;
				FlatRoofWindZoneProperties rod = this.Data as FlatRoofWindZoneProperties;
				// Steps forward one edge, wrapping from the last point back to 0.
				int index = markedContourPt+1;
				index = index%drawPath.RoofSurface.Points.Count;
				markedContourPt=index;
				this.UpdateDialogData(false);
				previewCrtl.SetDrawManager(drawPath,rod,markedContourPt);
				previewCrtl.CreateDrawing(true);
			}
			finally
			{
				this.updatingDialogData = udd;
			}
		}

		private void cbAutomatic_CheckedChanged(object sender, EventArgs e)
		{
			bool udd = this.updatingDialogData;
			try
			{
				if(updatingDialogData==true)
					return;
				FlatRoofWindZoneProperties rod = this.Data as FlatRoofWindZoneProperties;
				WindZoneItem item = rod[markedContourPt];
				// Writes the new checkbox state into the model first, so the branch below tests
				// the updated Automatic value.
				UpdateDialogData(true);
				if(rod.Automatic==true)
				{
					numB0.Value = item.Width_0;
					numE0.Value = item.EffectWidth_0;
				}
				else
					numE0.Value = item.Width_0;
			}
			finally
			{
				this.updatingDialogData = udd;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				// components holds the designer-created components that need disposing together
				// with the page.
				if(components!=null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Vom Designer erstellter Code
		private void InitializeComponent()
		{
			Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FlatRoofWindZoneMultiPage));
			this.ultraTabPageControl1 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			this.lbTextMethod1055 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.boxChangeSide = new System.Windows.Forms.GroupBox();
			this.numCurrLength = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lbCurrLength = new System.Windows.Forms.Label();
			this.wcBtPrev = new System.Windows.Forms.Button();
			this.wcBtNext = new System.Windows.Forms.Button();
			this.boxDir90 = new System.Windows.Forms.GroupBox();
			this.sketchB = new Torvolio.CyGUI.Sketches.SketchStatic();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.numE0 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lbCrit0 = new System.Windows.Forms.Label();
			this.lbWidthE = new System.Windows.Forms.Label();
			this.numB0 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.label6 = new System.Windows.Forms.Label();
			this.cbAutomatic = new System.Windows.Forms.CheckBox();
			this.boxRefHeight = new System.Windows.Forms.GroupBox();
			this.sketchHight = new Torvolio.CyGUI.Sketches.SketchStatic();
			this.num2xH = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numH = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lbHx2 = new System.Windows.Forms.Label();
			this.lbHight = new System.Windows.Forms.Label();
			this.ultraTabPageControl2 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			this.lbTextMethodRuscheweyh = new System.Windows.Forms.Label();
			this.numBorderWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numSolarPlantHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lbBorderWith = new System.Windows.Forms.Label();
			this.lbSolarPlantHeight = new System.Windows.Forms.Label();
			this.previewPanel = new System.Windows.Forms.Panel();
			this.ultraTabControl1 = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
			this.ultraTabSharedControlsPage1 = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
			this.label5 = new System.Windows.Forms.Label();
			this.lbWarning = new System.Windows.Forms.Label();

			this.ultraTabPageControl1.SuspendLayout();
			this.boxChangeSide.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numCurrLength)).BeginInit();
			this.boxDir90.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.sketchB)).BeginInit();
			this.groupBox2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numE0)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numB0)).BeginInit();
			this.boxRefHeight.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.sketchHight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.num2xH)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numH)).BeginInit();
			this.ultraTabPageControl2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numBorderWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numSolarPlantHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraTabControl1)).BeginInit();
			this.ultraTabControl1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			(this).SuspendLayout();			
			this.ultraTabPageControl1.Controls.Add(this.lbWarning);
			this.ultraTabPageControl1.Controls.Add(this.lbTextMethod1055);
			this.ultraTabPageControl1.Controls.Add(this.label4);
			this.ultraTabPageControl1.Controls.Add(this.label3);
			this.ultraTabPageControl1.Controls.Add(this.label2);
			this.ultraTabPageControl1.Controls.Add(this.label1);
			this.ultraTabPageControl1.Controls.Add(this.boxChangeSide);
			this.ultraTabPageControl1.Controls.Add(this.boxDir90);
			this.ultraTabPageControl1.Controls.Add(this.cbAutomatic);
			this.ultraTabPageControl1.Controls.Add(this.boxRefHeight);
			resources.ApplyResources(this.ultraTabPageControl1, "ultraTabPageControl1");
			this.ultraTabPageControl1.Name = "ultraTabPageControl1";
			resources.ApplyResources(this.lbTextMethod1055, "lbTextMethod1055");
			this.lbTextMethod1055.Name = "lbTextMethod1055";
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			this.boxChangeSide.Controls.Add(this.numCurrLength);
			this.boxChangeSide.Controls.Add(this.lbCurrLength);
			this.boxChangeSide.Controls.Add(this.wcBtPrev);
			this.boxChangeSide.Controls.Add(this.wcBtNext);
			resources.ApplyResources(this.boxChangeSide, "boxChangeSide");
			this.boxChangeSide.Name = "boxChangeSide";
			this.boxChangeSide.TabStop = false;
			this.numCurrLength.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numCurrLength, "numCurrLength");
			this.numCurrLength.LabelWidth = 24;
			this.numCurrLength.MaxValue = 10000;
			this.numCurrLength.Name = "numCurrLength";
			this.numCurrLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			resources.ApplyResources(this.lbCurrLength, "lbCurrLength");
			this.lbCurrLength.Name = "lbCurrLength";
			resources.ApplyResources(this.wcBtPrev, "btPrev");
			this.wcBtPrev.Name = "btPrev";
			this.wcBtPrev.UseVisualStyleBackColor = true;
			this.wcBtPrev.Click += new System.EventHandler(this.wcBtPrev_Click);
			resources.ApplyResources(this.wcBtNext, "btNext");
			this.wcBtNext.Name = "btNext";
			this.wcBtNext.UseVisualStyleBackColor = true;
			this.wcBtNext.Click += new System.EventHandler(this.wcBtNext_Click);
			this.boxDir90.Controls.Add(this.sketchB);
			this.boxDir90.Controls.Add(this.groupBox2);
			this.boxDir90.Controls.Add(this.numB0);
			this.boxDir90.Controls.Add(this.label6);
			resources.ApplyResources(this.boxDir90, "boxDir90");
			this.boxDir90.Name = "boxDir90";
			this.boxDir90.TabStop = false;
			this.sketchB.BackColor = System.Drawing.Color.White;
			resources.ApplyResources(this.sketchB, "sketchB");
			this.sketchB.Name = "sketchB";
			this.sketchB.TabStop = false;
			this.groupBox2.Controls.Add(this.numE0);
			this.groupBox2.Controls.Add(this.lbCrit0);
			this.groupBox2.Controls.Add(this.lbWidthE);
			resources.ApplyResources(this.groupBox2, "groupBox2");
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.TabStop = false;
			this.numE0.BackColor = System.Drawing.Color.Transparent;
			this.numE0.LabelWidth = 24;
			resources.ApplyResources(this.numE0, "numE0");
			this.numE0.MaxValue = 10000;
			this.numE0.Name = "numE0";
			this.numE0.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			resources.ApplyResources(this.lbCrit0, "lbCrit0");
			this.lbCrit0.Name = "lbCrit0";
			resources.ApplyResources(this.lbWidthE, "lbWidthE");
			this.lbWidthE.Name = "lbWidthE";
			this.numB0.BackColor = System.Drawing.Color.Transparent;
			this.numB0.LabelWidth = 24;
			resources.ApplyResources(this.numB0, "numB0");
			this.numB0.MaxValue = 10000;
			this.numB0.Name = "numB0";
			this.numB0.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			resources.ApplyResources(this.cbAutomatic, "cbAutomatic");
			this.cbAutomatic.Name = "cbAutomatic";
			this.cbAutomatic.UseVisualStyleBackColor = true;
			this.cbAutomatic.CheckedChanged += new System.EventHandler(this.cbAutomatic_CheckedChanged);
			this.boxRefHeight.Controls.Add(this.sketchHight);
			this.boxRefHeight.Controls.Add(this.num2xH);
			this.boxRefHeight.Controls.Add(this.numH);
			this.boxRefHeight.Controls.Add(this.lbHx2);
			this.boxRefHeight.Controls.Add(this.lbHight);
			resources.ApplyResources(this.boxRefHeight, "boxRefHeight");
			this.boxRefHeight.Name = "boxRefHeight";
			this.boxRefHeight.TabStop = false;
			this.sketchHight.BackColor = System.Drawing.Color.White;
			resources.ApplyResources(this.sketchHight, "sketchHight");
			this.sketchHight.Name = "sketchHight";
			this.sketchHight.TabStop = false;
			this.num2xH.BackColor = System.Drawing.Color.Transparent;
			this.num2xH.LabelWidth = 24;
			resources.ApplyResources(this.num2xH, "num2xH");
			this.num2xH.MaxValue = 10000;
			this.num2xH.Name = "num2xH";
			this.num2xH.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numH.BackColor = System.Drawing.Color.Transparent;
			this.numH.LabelWidth = 24;
			resources.ApplyResources(this.numH, "numH");
			this.numH.MaxValue = 10000;
			this.numH.Name = "numH";
			this.numH.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			resources.ApplyResources(this.lbHx2, "lbHx2");
			this.lbHx2.Name = "lbHx2";
			resources.ApplyResources(this.lbHight, "lbHight");
			this.lbHight.Name = "lbHight";
			this.ultraTabPageControl2.Controls.Add(this.lbTextMethodRuscheweyh);
			this.ultraTabPageControl2.Controls.Add(this.numBorderWidth);
			this.ultraTabPageControl2.Controls.Add(this.numSolarPlantHeight);
			this.ultraTabPageControl2.Controls.Add(this.lbBorderWith);
			this.ultraTabPageControl2.Controls.Add(this.lbSolarPlantHeight);
			resources.ApplyResources(this.ultraTabPageControl2, "ultraTabPageControl2");
			this.ultraTabPageControl2.Name = "ultraTabPageControl2";
			resources.ApplyResources(this.lbTextMethodRuscheweyh, "lbTextMethodRuscheweyh");
			this.lbTextMethodRuscheweyh.Name = "lbTextMethodRuscheweyh";
			this.numBorderWidth.BackColor = System.Drawing.Color.Transparent;
			this.numBorderWidth.LabelWidth = 24;
			resources.ApplyResources(this.numBorderWidth, "numBorderWidth");
			this.numBorderWidth.MaxValue = 10000;
			this.numBorderWidth.Name = "numBorderWidth";
			this.numBorderWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numSolarPlantHeight.BackColor = System.Drawing.Color.Transparent;
			this.numSolarPlantHeight.LabelWidth = 24;
			resources.ApplyResources(this.numSolarPlantHeight, "numSolarPlantHeight");
			this.numSolarPlantHeight.MaxValue = 10000;
			this.numSolarPlantHeight.Name = "numSolarPlantHeight";
			this.numSolarPlantHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			resources.ApplyResources(this.lbBorderWith, "lbBorderWith");
			this.lbBorderWith.Name = "lbBorderWith";
			resources.ApplyResources(this.lbSolarPlantHeight, "lbSolarPlantHeight");
			this.lbSolarPlantHeight.Name = "lbSolarPlantHeight";
			resources.ApplyResources(this.previewPanel, "previewPanel");
			this.previewPanel.Name = "previewPanel";
			this.ultraTabControl1.Controls.Add(this.ultraTabSharedControlsPage1);
			this.ultraTabControl1.Controls.Add(this.ultraTabPageControl1);
			this.ultraTabControl1.Controls.Add(this.ultraTabPageControl2);
			resources.ApplyResources(this.ultraTabControl1, "ultraTabControl1");
			this.ultraTabControl1.Name = "ultraTabControl1";
			this.ultraTabControl1.SharedControlsPage = this.ultraTabSharedControlsPage1;
			this.ultraTabControl1.Style = (Infragistics.Win.UltraWinTabControl.UltraTabControlStyle)9;
			ultraTab1.Key = "DIN1055";
			ultraTab1.TabPage = this.ultraTabPageControl1;
			resources.ApplyResources(ultraTab1, "ultraTab1");
			ultraTab1.ForceApplyResources = "";
			ultraTab2.Key = "Ruscheweyh";
			ultraTab2.TabPage = this.ultraTabPageControl2;
			resources.ApplyResources(ultraTab2, "ultraTab2");
			ultraTab2.ForceApplyResources = "";
			this.ultraTabControl1.Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] {
            ultraTab1,
            ultraTab2});
			this.ultraTabControl1.SelectedTabChanged += new Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventHandler(this.ultraTabControl1_SelectedTabChanged);
			resources.ApplyResources(this.ultraTabSharedControlsPage1, "ultraTabSharedControlsPage1");
			this.ultraTabSharedControlsPage1.Name = "ultraTabSharedControlsPage1";
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			this.lbWarning.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(128)))));
			resources.ApplyResources(this.lbWarning, "lbWarning");
			this.lbWarning.ForeColor = System.Drawing.Color.Red;
			this.lbWarning.Name = "lbWarning";
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.label5);
			this.Controls.Add(this.ultraTabControl1);
			this.Controls.Add(this.previewPanel);
			this.Name = "FlatRoofWindZoneMultiPage";
			this.Load += new System.EventHandler(this.FlatRoofWindZoneViewPanel_Load);
			this.ultraTabPageControl1.ResumeLayout(false);
			this.ultraTabPageControl1.PerformLayout();
			this.boxChangeSide.ResumeLayout(false);
			this.boxChangeSide.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numCurrLength)).EndInit();
			this.boxDir90.ResumeLayout(false);
			this.boxDir90.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.sketchB)).EndInit();
			this.groupBox2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numE0)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numB0)).EndInit();
			this.boxRefHeight.ResumeLayout(false);
			this.boxRefHeight.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.sketchHight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.num2xH)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numH)).EndInit();
			this.ultraTabPageControl2.ResumeLayout(false);
			this.ultraTabPageControl2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numBorderWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numSolarPlantHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraTabControl1)).EndInit();
			this.ultraTabControl1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			(this).ResumeLayout(false);
			(this).PerformLayout();
		}

		private IContainer components;
		private Panel previewPanel;
		private Infragistics.Win.UltraWinTabControl.UltraTabControl ultraTabControl1;
		private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage ultraTabSharedControlsPage1;
		private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl1;
		private Infragistics.Win.UltraWinTabControl.UltraTabPageControl ultraTabPageControl2;
		private GroupBox boxRefHeight;
		private SketchStatic sketchHight;
		private NumericEditor numBorderWidth;
		private NumericEditor numE0;
		private Label lbWidthE;
		private GroupBox boxDir90;
		private NumericEditor num2xH;
		private GroupBox groupBox2;
		private Label lbBorderWith;
		private Label label6;
		private Label lbHx2;
		private Label lbHight;
		private Label lbCrit0;
		private CheckBox cbAutomatic;
		private NumericEditor numH;
		private NumericEditor numSolarPlantHeight;
		private NumericEditor numB0;
		private SketchStatic sketchB;
		private Label lbSolarPlantHeight;
		private NumericEditor numCurrLength;
		private Label lbCurrLength;
		private Button wcBtNext;
		private Button wcBtPrev;
		private GroupBox boxChangeSide;
		private Label lbTextMethod1055;
		private Label lbTextMethodRuscheweyh;
		private Label label4;
		private Label label3;
		private Label label2;
		private Label label1;
		private Label label5;
        private Label lbWarning;
		#endregion
	}
}
