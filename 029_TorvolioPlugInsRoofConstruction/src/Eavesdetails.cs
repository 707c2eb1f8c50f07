/*
 * A dialog page that lets the user choose how the roof's eaves end (visible rafter head or one of
 * three cornice variants), set fascia board height, width and cut angle, and see a schematic
 * preview. UpdateDialogData works in both directions: with false it loads the default crease's
 * cornice and rafter into the controls; with true it derives rafter cut types from the selection
 * and copies the cornice and rafter settings to every crease of every roof section. The field rp
 * carries the rafter copy from loading to saving. ShowCornice redraws the preview and also writes
 * the chosen type and angle mode back into the cornice. The radio handlers suggest a height and
 * raise OnDialogPageChanged.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Infragistics.Win.Misc;
using Torvolio.CyGUI.Sketches;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.RoofConstruction
{
	/// <summary>
	/// Der Dialog zur Bearbeitung der Traufdetails im Dachkonstruktionsdialog.
	/// </summary>
	public partial class EavesDetails : CyUserDialogPage
	{
		private UltraGroupBox ultraGroupBox1;
		private UltraGroupBox grpEavesDetails;
		private RadioButton optHeadVisible;
		private RadioButton optCornice1;
		private RadioButton optCornice2;
		private RadioButton optCornice3;
		private SketchDynamic sketchDynamic;
		private RadioButton optRightAngled;
		private RadioButton optAngle;
		private NumericEditor numSectionAngle;
		private NumericEditor numBoardWidth;
		private Label labelBoardWidth;
		private Label label1;
		private NumericEditor numHeight;
		private UltraGroupBox grpFrontBoard;
		private IContainer components;

		/// <summary>
		/// Working copy of the default crease's rafter, cloned when the dialog is filled. Saving
		/// edits this instance and hands out fresh clones, so no crease shares it. If saving runs
		/// before any fill, it starts from a new RafterProperties.
		/// </summary>
		RafterProperties     rp = new RafterProperties();

		// default constructor
		public EavesDetails() : this(false)
		{
		}
 
		/// <summary>
		/// With preInitialize true, only size and text are read from resources and control creation
		/// is left to PostInitialize. The controls must not be used before that call.
		/// </summary>
		public EavesDetails(bool preInitialize)
		{
			if (preInitialize)
			{
				preInitialized = true;
				ResourceManager lrm = new ResourceManager(typeof(EavesDetails));
				preInitSize = (Size)lrm.GetObject("$this.Size");
				preInitText = lrm.GetString("$this.Text");
			}
			else
			{
				InitializeComponent();
			}
		}
 
		/// <summary>
		/// Bereinigt alle verwendeten Ressourcen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing)
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		// Sketchen beim Optionswechsel wird mit der bergebenen Gesimsbreite
		// neu gezeichnet.
		private void UpdateSketches()
		{
			// Resets to a 1 by 1 world, so all vertex coordinates here and in the callers lie
			// roughly in that unit square. Nothing is cleared here: the fascia and its back edge
			// are added on top of whatever the caller already drew.
			sketchDynamic.BaseSketch = null;
			sketchDynamic.WorldHeight = 1;
			sketchDynamic.WorldWidth = 1;

			// Fascia
			Vector2List vlBoard = new Vector2List();
			// Fascia board as a strip between x 0.9 and 1.1, with top corners at heights 0.85 and
			// 0.98.
			vlBoard.Add(new Vector2(1.1, 0.98));
			vlBoard.Add(new Vector2(1.1,    0));
			vlBoard.Add(new Vector2(0.9,    0));
			vlBoard.Add(new Vector2(0.9, 0.85));
			Poly2 lPoly = new Poly2(vlBoard);
			SketchPolygon skpoly = new SketchPolygon(sketchDynamic, lPoly);
			sketchDynamic.AddPrimitive(skpoly);
			skpoly.Filling.FillColor = Color.LightGray;
			skpoly.Filling.BackColor = Color.LightGray;

			// Fascia Hinterkante
			Vector2List vlBoard2 = new Vector2List();
			// Slanted yellow band from the fascia top down to near (0.4, 0.4), marking the board's
			// back edge.
			vlBoard2.Add(new Vector2(1.0,  1.0));
			vlBoard2.Add(new Vector2(0.4,  0.4));
			vlBoard2.Add(new Vector2(0.45, 0.35));
			vlBoard2.Add(new Vector2(1.1,  1.0));
			lPoly = new Poly2(vlBoard2);
			skpoly = new SketchPolygon(sketchDynamic, lPoly);
			skpoly.Filling.FillColor = Color.Yellow;
			skpoly.Filling.BackColor = Color.Yellow;
			sketchDynamic.AddPrimitive(skpoly);
		}

		// Traufdesign fr "Sparrenkopf sichtbar anzeigen"
		void ShowHead()
		{
			// Rafter head outline, filled with a bitmap. The fascia is added afterwards by
			// UpdateSketches.
			Vector2List vlSparren = new Vector2List();
			vlSparren.Add(new Vector2(0.95, 0.85));
			vlSparren.Add(new Vector2(0.46, 0.36));
			vlSparren.Add(new Vector2(0.51, 0.31));
			vlSparren.Add(new Vector2(0.56, 0.31));
			vlSparren.Add(new Vector2(0.95,  0.7));

			Poly2 lPoly = new Poly2(vlSparren);
			SketchPolygon skp = new SketchPolygon(sketchDynamic, lPoly);
			skp.Filling.Image = ResourceHelper.LoadBitmap("Sparren.bmp");
			sketchDynamic.AddPrimitive(skp);
			UpdateSketches();
		}

		// Traufdesign fr "Sparrenkeilung"
		void ShowCornice(PrincipalCorniceProperties p_Cornice)
		{
			// Every call starts from an empty sketch and rebuilds only the primitives of the
			// checked option. With Cornice1 the fascia is added after the cornice shape; with
			// Cornice2 and Cornice3 it is added before.
			sketchDynamic.Clear(false);

			if (optHeadVisible.Checked)
			{
				ShowHead();
				// The cornice type is stored here, not in the save branch of UpdateDialogData. It
				// reaches the data because UpdateDialogData calls this method on both paths.
				p_Cornice.Typ = ePrincipalCorniceType.Head;
			}

			if (optCornice1.Checked)
			{
				p_Cornice.Typ = ePrincipalCorniceType.Cornice;

				Vector2List vlCornice = new Vector2List();
				vlCornice.Add(new Vector2(0.45, 0.35));
				vlCornice.Add(new Vector2(0.45,  0.2));
				vlCornice.Add(new Vector2(0.95,  0.2));
				vlCornice.Add(new Vector2(0.95, 0.85));

				Poly2 lPoly = new Poly2(vlCornice);
				SketchPolygon skp = new SketchPolygon(sketchDynamic, lPoly);
				skp.Filling.Image = ResourceHelper.LoadBitmap("Gesims.gif");
				skp.ImageTiled = true;
				sketchDynamic.AddPrimitive(skp);
				UpdateSketches();
			}

			if (optCornice2.Checked)
			{
				p_Cornice.Typ = ePrincipalCorniceType.Cornice2;
				UpdateSketches();

				Vector2List vlCornice = new Vector2List();
				vlCornice.Add(new Vector2(1.1, 1.0));
				vlCornice.Add(new Vector2(0.45, 0.35));
				vlCornice.Add(new Vector2(0.55, 0.25));
				vlCornice.Add(new Vector2(1.3, 1.0));

				Poly2 lPoly = new Poly2(vlCornice);
				SketchPolygon skp = new SketchPolygon(sketchDynamic, lPoly);
				skp.Filling.Image = ResourceHelper.LoadBitmap("Gesims.gif");
				skp.ImageTiled = true;
				sketchDynamic.AddPrimitive(skp);
			}

			if (optCornice3.Checked)
			{
				p_Cornice.Typ = ePrincipalCorniceType.Cornice3;
				UpdateSketches();

				Vector2List vlCornice = new Vector2List();
				vlCornice.Add(new Vector2(0.55,  0.3));
				vlCornice.Add(new Vector2(0.9,  0.3));
				vlCornice.Add(new Vector2(0.9,  0.8));
				Poly2 lPoly = new Poly2(vlCornice);
				SketchPolygon skp = new SketchPolygon(sketchDynamic, lPoly);
				skp.Filling.Image = ResourceHelper.LoadBitmap("Gesims.gif");
				skp.ImageTiled = true;
				sketchDynamic.AddPrimitive(skp);

				Vector2List vlCornice2 = new Vector2List();
				vlCornice2.Add(new Vector2(1.1, 1.0));
				vlCornice2.Add(new Vector2(0.45, 0.35));
				vlCornice2.Add(new Vector2(0.55, 0.25));
				vlCornice2.Add(new Vector2(1.3, 1.0));

				lPoly = new Poly2(vlCornice2);
				skp = new SketchPolygon(sketchDynamic, lPoly);
				skp.Filling.Image = ResourceHelper.LoadBitmap("Gesims.gif");
				skp.ImageTiled = true;
				sketchDynamic.AddPrimitive(skp);
			}

			// If neither angle radio is checked, RightAngled keeps its previous value.
			if (optRightAngled.Checked)
			{
				p_Cornice.RightAngled = true;
			}

			if (optAngle.Checked)
			{
				p_Cornice.RightAngled = false;
			}
 		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Reentry guard while controls are being set. The flag is reset on each return path:
			// the null-data exit and the end of the method.
			if (updatingDialogData)
				return UpdateDialogDataResult.nothingMoreToDo;

			updatingDialogData = true;
			RoofStyleBaseProperties rsProps = Data as RoofStyleBaseProperties;
			if (rsProps == null)
			{
				updatingDialogData = false;
				return UpdateDialogDataResult.unchanged;
			}
			// The default crease's own cornice object, edited in place when saving.
			PrincipalCorniceProperties cornice = rsProps.DefaultCrease.Cornice;

			UpdateDialogDataResult result;
			if (!updateDialogData)
			{
				// Dialog mit Daten fllen
				RoofCrease crease = rsProps.DefaultCrease;

				// Daten des Sparrens sichern
				rp = (RafterProperties)crease.Rafter.Clone();

				// A type outside these four cases leaves the radio selection as it was.
				switch (cornice.Typ)
				{
					case ePrincipalCorniceType.Head:
						optHeadVisible.Checked = true;
						break;
					case ePrincipalCorniceType.Cornice:
						optCornice1.Checked = true;
						break;
					case ePrincipalCorniceType.Cornice2:
						optCornice2.Checked = true;
						break;
					case ePrincipalCorniceType.Cornice3:
						optCornice3.Checked = true;
						break;
				}

				if (cornice.RightAngled)
					optRightAngled.Checked = true;
				else
					optAngle.Checked = true;

				// Checking a cornice radio above fires its handler, which overwrites numHeight
				// with rafter height plus board width. Loading the stored values afterwards
				// restores the saved height. For example, the handler sets 0.16 + 0.02 = 0.18, and
				// the stored 0.19 then replaces it.
				numBoardWidth.Value   = cornice.BoardWidth;
				numHeight.Value       = cornice.Height;
				numSectionAngle.Value = cornice.Angle;
				result = UpdateDialogDataResult.modified;
			}
			else
			{
				// Dialog lesen
					
				// Sparrenschnitt wird durch Daten im Dialog bestimmt
				if (optCornice1.Checked) 
				{
					// Spitze des Sparrens wird angeschnitten 
					// Schnittkante verluft orthogonal zur Sparrenmitte
					// Sparren wird am Gesims ausgeklinkt
					rp.HeadDistance = numHeight.Value - numBoardWidth.Value;
					// The head distance computed just before is height minus board width, e.g.
					// 0.19 − 0.02 = 0.17.
					rp.CutType1 = eRafterCutType.TransverseToAxes;
					rp.CutType2 = eRafterCutType.RebateNotch;
				}

				if (optCornice2.Checked) 
				{
					// This is the only case where the editor's section angle becomes a rafter cut
					// angle. With the head option, rp is saved with its cut settings unchanged.
					if (optAngle.Checked) 
					{
						// Sparren wird unter Angabe eines Winkels geschnitten 
						rp.CutType1 = eRafterCutType.ByAngle;
						rp.CutAngle1 = numSectionAngle.Value;
					}
					else
					{
						// Sparren wird senkrecht geschnitten
						rp.CutType1 = eRafterCutType.Vertical;
					}
					// Sparren wird nicht angeschnitten
					rp.CutType2 = eRafterCutType.NoCut;
				}

				if (optCornice3.Checked) 
				{
					// Sparren wird senkrecht geschnitten
					rp.CutType1 = eRafterCutType.Vertical;
					// Sparren wird nicht angeschnitten
					rp.CutType2 = eRafterCutType.NoCut;
				}

				cornice.Height       = numHeight.Value;
				cornice.BoardWidth   = numBoardWidth.Value;
				cornice.Angle        = numSectionAngle.Value;
                // The default crease and every crease of every section each receive their own
                // clone of rp, plus the cornice values copied from the default cornice.
                rsProps.DefaultCrease.Rafter = (RafterProperties)rp.Clone();
				rsProps.StartFireUpdateDialog();
                foreach (RoofSection section_in in rsProps.RoofSections)
                {
                    foreach (RoofCrease crease_in in section_in.RoofCreases)
                    {
                        crease_in.Cornice.CopyValuesFrom(cornice);
                        crease_in.Rafter = (RafterProperties)rp.Clone();
                    }

                }
				result = UpdateDialogDataResult.fireGlobalUpdate;
			}

			// Runs on both paths. The Enabled state comes from the previous call's control update,
			// so the first call sees the designer default.
			if (numSectionAngle.Enabled)
				rsProps.DefaultCrease.Rafter.Angle = numSectionAngle.Value;

			// The head option disables the whole fascia group. Cornice1 locks the angle controls
			// because its cut is transverse to the rafter axis and ignores the angle.
			if (optHeadVisible.Checked)
				grpFrontBoard.Enabled = false;
			else
			{
				grpFrontBoard.Enabled = true;
				optAngle.Enabled                = !optCornice1.Checked;
				optRightAngled.Enabled          = !optCornice1.Checked;
				numSectionAngle.Enabled         = !optCornice1.Checked;
			}

            // Redrawing here also writes Typ and RightAngled into cornice, on loading as well as
            // on saving.
            ShowCornice(cornice);

            updatingDialogData = false;
			return result;
		}

		#region Windows Form Designer Code
		/// <summary>
		/// Erforderliche Methode fr die Designeruntersttzung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor gendert
		/// werden.
		/// </summary>
		private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EavesDetails));
            this.sketchDynamic = new Torvolio.CyGUI.Sketches.SketchDynamic();
            this.ultraGroupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.grpEavesDetails = new Infragistics.Win.Misc.UltraGroupBox();
            this.optCornice3 = new System.Windows.Forms.RadioButton();
            this.optCornice2 = new System.Windows.Forms.RadioButton();
            this.optCornice1 = new System.Windows.Forms.RadioButton();
            this.optHeadVisible = new System.Windows.Forms.RadioButton();
            this.optRightAngled = new System.Windows.Forms.RadioButton();
            this.grpFrontBoard = new Infragistics.Win.Misc.UltraGroupBox();
            this.labelBoardWidth = new System.Windows.Forms.Label();
            this.numBoardWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numSectionAngle = new Torvolio.CyGUI.Controls.NumericEditor();
            this.optAngle = new System.Windows.Forms.RadioButton();
            this.label1 = new System.Windows.Forms.Label();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).BeginInit();
            this.ultraGroupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpEavesDetails)).BeginInit();
            this.grpEavesDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpFrontBoard)).BeginInit();
            this.grpFrontBoard.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numBoardWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSectionAngle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // sketchDynamic
            // 
            resources.ApplyResources(this.sketchDynamic, "sketchDynamic");
            this.sketchDynamic.BackColor = System.Drawing.Color.White;
            this.sketchDynamic.DecimalPlaces = 0;
            this.sketchDynamic.Name = "sketchDynamic";
            this.sketchDynamic.VirtualSize = new System.Drawing.Size(228, 223);
            // 
            // ultraGroupBox1
            // 
            this.ultraGroupBox1.Controls.Add(this.sketchDynamic);
            resources.ApplyResources(this.ultraGroupBox1, "ultraGroupBox1");
            this.ultraGroupBox1.Name = "ultraGroupBox1";
            // 
            // grpEavesDetails
            // 
            this.grpEavesDetails.Controls.Add(this.optCornice3);
            this.grpEavesDetails.Controls.Add(this.optCornice2);
            this.grpEavesDetails.Controls.Add(this.optCornice1);
            this.grpEavesDetails.Controls.Add(this.optHeadVisible);
            resources.ApplyResources(this.grpEavesDetails, "grpEavesDetails");
            this.grpEavesDetails.Name = "grpEavesDetails";
            // 
            // optCornice3
            // 
            resources.ApplyResources(this.optCornice3, "optCornice3");
            this.optCornice3.Name = "optCornice3";
            this.optCornice3.CheckedChanged += new System.EventHandler(this.OptubCornice3Click);
            // 
            // optCornice2
            // 
            resources.ApplyResources(this.optCornice2, "optCornice2");
            this.optCornice2.Name = "optCornice2";
            this.optCornice2.CheckedChanged += new System.EventHandler(this.OptCornice2Click);
            // 
            // optCornice1
            // 
            resources.ApplyResources(this.optCornice1, "optCornice1");
            this.optCornice1.Name = "optCornice1";
            this.optCornice1.CheckedChanged += new System.EventHandler(this.OptCornice1Click);
            // 
            // optHeadVisible
            // 
            this.optHeadVisible.Checked = true;
            resources.ApplyResources(this.optHeadVisible, "optHeadVisible");
            this.optHeadVisible.Name = "optHeadVisible";
            this.optHeadVisible.TabStop = true;
            this.optHeadVisible.CheckedChanged += new System.EventHandler(this.OptHeadVisibleCheckedChanged);
            // 
            // optRightAngled
            // 
            resources.ApplyResources(this.optRightAngled, "optRightAngled");
            this.optRightAngled.Name = "optRightAngled";
            this.optRightAngled.CheckedChanged += new System.EventHandler(this.OptRightAngledCheckedChanged);
            // 
            // grpFrontBoard
            // 
            this.grpFrontBoard.Controls.Add(this.labelBoardWidth);
            this.grpFrontBoard.Controls.Add(this.numBoardWidth);
            this.grpFrontBoard.Controls.Add(this.numSectionAngle);
            this.grpFrontBoard.Controls.Add(this.optAngle);
            this.grpFrontBoard.Controls.Add(this.optRightAngled);
            this.grpFrontBoard.Controls.Add(this.label1);
            this.grpFrontBoard.Controls.Add(this.numHeight);
            resources.ApplyResources(this.grpFrontBoard, "grpFrontBoard");
            this.grpFrontBoard.Name = "grpFrontBoard";
            // 
            // labelBoardWidth
            // 
            resources.ApplyResources(this.labelBoardWidth, "labelBoardWidth");
            this.labelBoardWidth.Name = "labelBoardWidth";
            // 
            // numBoardWidth
            // 
            this.numBoardWidth.BackColor = System.Drawing.Color.Transparent;
            this.numBoardWidth.DecimalPlaces = -4;
            resources.ApplyResources(this.numBoardWidth, "numBoardWidth");
            this.numBoardWidth.MaxValue = 0.03;
            this.numBoardWidth.MinValue = 0.001;
            this.numBoardWidth.Name = "numBoardWidth";
            this.numBoardWidth.Value = 0.02;
            this.numBoardWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.length;
            // 
            // numSectionAngle
            // 
            this.numSectionAngle.BackColor = System.Drawing.Color.Transparent;
            this.numSectionAngle.DecimalPlaces = -4;
            resources.ApplyResources(this.numSectionAngle, "numSectionAngle");
            this.numSectionAngle.MaxValue = 6.2831;
            this.numSectionAngle.Name = "numSectionAngle";
            this.numSectionAngle.Value = 0.7853500001100001;
            this.numSectionAngle.ValueType = Torvolio.CyGUI.Controls.NumericValueType.angle;
            // 
            // optAngle
            // 
            resources.ApplyResources(this.optAngle, "optAngle");
            this.optAngle.Name = "optAngle";
            this.optAngle.CheckedChanged += new System.EventHandler(this.OptAngleCheckedChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            this.numHeight.DecimalPlaces = -4;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MaxValue = 0.5;
            this.numHeight.MinValue = 0.05;
            this.numHeight.Name = "numHeight";
            this.numHeight.Value = 0.19;
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.length;
            // 
            // EavesDetails
            // 
            this.Controls.Add(this.grpFrontBoard);
            this.Controls.Add(this.grpEavesDetails);
            this.Controls.Add(this.ultraGroupBox1);
            this.Name = "EavesDetails";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).EndInit();
            this.ultraGroupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpEavesDetails)).EndInit();
            this.grpEavesDetails.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grpFrontBoard)).EndInit();
            this.grpFrontBoard.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numBoardWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSectionAngle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Builds the controls that the preInitialize constructor deferred.
		/// </summary>
		public override void PostInitialize ()
		{
			base.PostInitialize ();
			InitializeComponent();
		}

		private void OptHeadVisibleCheckedChanged(object sender, System.EventArgs e)
		{
			this.OnDialogPageChanged(sender, e);
		}

		private void OptCornice1Click(object sender, System.EventArgs e)
		{
			RoofStyleBaseProperties rsProps = Data as RoofStyleBaseProperties;
			if (rsProps != null)
				numHeight.Value =  rsProps.DefaultCrease.Rafter.Height + numBoardWidth.Value;
			this.OnDialogPageChanged(sender, e);
		}

		private void OptCornice2Click(object sender, System.EventArgs e)
		{
			RoofStyleBaseProperties rsProps = Data as RoofStyleBaseProperties;
			if (rsProps != null)
				numHeight.Value =  rsProps.DefaultCrease.Rafter.Height + numBoardWidth.Value;
			this.OnDialogPageChanged(sender, e);
		}

		private void OptubCornice3Click(object sender, System.EventArgs e)
		{
			RoofStyleBaseProperties rsProps = Data as RoofStyleBaseProperties;
			if (rsProps != null)
				numHeight.Value =  rsProps.DefaultCrease.Rafter.Height + numBoardWidth.Value;
			this.OnDialogPageChanged(sender, e);
		}

		private void OptRightAngledCheckedChanged(object sender, System.EventArgs e)
		{
			this.OnDialogPageChanged(sender, e);
		}

		private void OptAngleCheckedChanged(object sender, System.EventArgs e)
		{
			this.OnDialogPageChanged(sender, e);
		}
	}
}
