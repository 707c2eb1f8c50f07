/*
 * Edits the dimensions of one sectional element and previews the modelled cross-section in a
 * sketch control. OnLoad fills the editors from the element's properties, then asks the
 * IfcSectionalModeler for results and draws them. Every editor or checkbox change writes all
 * values back into the same properties object. The modeler is called again only when the
 * properties' XML form differs from the last one sent. The turn buttons rotate the element through
 * the modeler and redraw. In export mode only the title and the look of the OK button change.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using MelviZa;
using MelviZa.Ifc;
using static MelviZa.Ifc.IfcModel;
using static MelviZa.Ifc.IfcSectional;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Sketches;
using _VTX = A.Resources;


namespace MelviZa.Forms {
	public class IfcSectionDialog : System.Windows.Forms.Form {
        /// <summary>
        /// Element being edited; the dialog changes its Properties object in place. If it is still
        /// null at load, a new default helper replaces it.
        /// </summary>
        private SectionEntityHelper mData = null;
        private IfcSectionalModeler mModeler = null;
        /// <summary>
        /// Defaults to define; only export changes anything, and only in OnLoad.
        /// </summary>
        private eModus mModus = eModus.define;
        /// <summary>
        /// Last value returned by createSectionalLines, which may be null.
        /// </summary>
        private Results mResults = null;
        /// <summary>
        /// Gates UpdateResults and the redraw after each turn button; while false, both are
        /// skipped.
        /// </summary>
        private bool bUpdate = true;
        /// <summary>
        /// Cleared by UpdateData so that filling the editors does not trigger
        /// DataEdit_ValueChanged.
        /// </summary>
        private bool bNotify = true;
        /// <summary>
        /// XML of the properties last passed to ChangeSectionElement, so unchanged values cause no
        /// modeler call.
        /// </summary>
        private string mStrOld = string.Empty;

        /// <summary>
        /// Assigned only in DrawResults; read by callers after the dialog closes.
        /// </summary>
        public Results Res{
            get{ return this.mResults;}
            private set{ this.mResults = value;}
        }

		#region Controls und Variablen

        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox1;
        private Infragistics.Win.Misc.UltraLabel ultraLabel2;
        private Infragistics.Win.Misc.UltraLabel ultraLabel1;
        private NumericEditor TopEdit;
        private NumericEditor HeightEdit;

        private System.ComponentModel.IContainer components;
        private Infragistics.Win.Misc.UltraLabel ultraLabel3;
        private NumericEditor inDiaEdit;
        private Infragistics.Win.Misc.UltraLabel ultraLabel5;
        private Infragistics.Win.Misc.UltraLabel ultraLabel4;
        private NumericEditor rightOuterEdit;
        private NumericEditor leftOuterEdit;
        private SketchDynamic sdSketch;
        private Infragistics.Win.Misc.UltraLabel ultraLabel8;
        private Infragistics.Win.Misc.UltraButton btRePos;
        private Infragistics.Win.Misc.UltraGroupBox gbConnected;
        private Infragistics.Win.Misc.UltraLabel ultraLabel7;
        private Infragistics.Win.Misc.UltraLabel ultraLabel6;
        private NumericEditor botConEdit;
        private NumericEditor topConEdit;
        private Infragistics.Win.Misc.UltraButton btTurn180;
        private ToolTip toolTip1;
        private Infragistics.Win.Misc.UltraButton btTurnLeft;
        private Infragistics.Win.Misc.UltraButton btTurnRight;
        private Infragistics.Win.Misc.UltraButton btOK;
        private Infragistics.Win.Misc.UltraButton btCancel;
        private System.Windows.Forms.CheckBox cbLayerWise;

		#endregion Controls und Variablen
		#region ---------------- Constructors ----------

        public IfcSectionDialog() {
            this.InitializeComponent();
        }


        /// <param name="data"></param>
        /// <param name="modeler"></param>
        public IfcSectionDialog(SectionEntityHelper data, IfcSectionalModeler modeler) {
            this.InitializeComponent();
            this.mData = data;
            this.mModeler = modeler;
        }

        /// <param name="data"></param>
        /// <param name="modeler"></param>
        /// <param name="m"></param>
        public IfcSectionDialog(SectionEntityHelper data, IfcSectionalModeler modeler, eModus m)
            : this(data, modeler) {
            this.mModus = m;
        }

		#endregion ---------------- Constructors ----------
        #region ctrl handler


        /// <summary>
        /// Order matters: mData must exist before UpdateData reads its Properties. The two crossing
        /// diagonals over the unit square stay visible until DrawResults clears the sketch, and
        /// remain if the modeler returns null.
        /// </summary>
        private void OnLoad(object sender, System.EventArgs e) {
            if (this.mModus == eModus.export) {
                this.Text = _VTX.strSectionalDataTransfer;
                this.btOK.Text = _VTX.strDataTransfer;
                // Alpha 50 tints the OK button a faint red to mark the export action.
                this.btOK.BackColor = Color.FromArgb(50, Color.Red);
                btOK.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True;
            }

            if (this.mData == null) {
                this.mData = new SectionEntityHelper();
            }

            // SketchLines
            Line2 line = new Line2(0, 0, 1, 1);
            SketchLine sl = new SketchLine(sdSketch, line);
            sl.LineProps.Width = 2f;
            this.sdSketch.AddPrimitive(sl);

            line = new Line2(1, 0, 0, 1);
            sl = new SketchLine(sdSketch, line);
            sl.LineProps.Width = 2f;
            this.sdSketch.AddPrimitive(sl);
            this.sdSketch.ShowAll();
            this.UpdateData();
            this.UpdateResults();
        }

        /// <summary>
        /// Setting Value on each editor raises its change event; bNotify makes the handler return
        /// at once. Any exception is swallowed, and finally re-enables notification even then.
        /// </summary>
        private void UpdateData() {
            try {
                this.bNotify = false;
                IfcSectionalProperties props = this.mData.Properties;
                this.leftOuterEdit.Value = props.b1;
                this.rightOuterEdit.Value = props.b2;
                this.HeightEdit.Value = props.h1;
                this.TopEdit.Value = props.h2;
                this.inDiaEdit.Value = props.t;
                this.topConEdit.Value = props.sh1;
                this.botConEdit.Value = props.sh2;
                this.cbLayerWise.Checked = props.withLayer;
            } catch {
            } finally {
                this.bNotify = true;
            }
        }

        /// <summary>
        /// Wired to ValueChanged of most editors, ValueChanging of inDiaEdit and CheckedChanged of
        /// cbLayerWise, so all edits take this path.
        /// </summary>
        private void DataEdit_ValueChanged(object sender, System.EventArgs e) {
            // Einstellen der Property
            if (!this.bNotify) return;

            this.SetIfcProperties();
            this.UpdateResults();
        }

        /// <summary>
        /// Copies all eight values, not only the one that changed, so the properties always match
        /// the whole form.
        /// </summary>
        private void SetIfcProperties() {
            IfcSectionalProperties props = this.mData.Properties;
            props.b1 = this.leftOuterEdit.Value;
            props.b2 = this.rightOuterEdit.Value;
            props.h1 = this.HeightEdit.Value;
            props.h2 = this.TopEdit.Value;
            props.t = this.inDiaEdit.Value;
            props.sh1 = this.topConEdit.Value;
            props.sh2 = this.botConEdit.Value;
            props.withLayer = this.cbLayerWise.Checked;
        }

        /// <summary>
        /// Dotted, thin and light gray, so construction lines sit behind the modeler's solid lines.
        /// </summary>
        private void DrawLine(Line2 l) {
            SketchLine sl = new SketchLine(this.sdSketch, l);
            sl.LineProps.PenStyle = Torvolio.CyGUI.Drawing.PenStyle.Point;
            sl.LineProps.Width = 1f;
            sl.LineProps.LineColor = Color.LightGray;
            this.sdSketch.AddPrimitive(sl);
        }

        private void DrawCorridorLine(Line2 l, Color c) {
            SketchLine sl = new SketchLine(this.sdSketch, l);
            sl.LineProps.PenStyle = Torvolio.CyGUI.Drawing.PenStyle.Solid;
            sl.LineProps.Width = 1f;
            sl.LineProps.LineColor = c;
            this.sdSketch.AddPrimitive(sl);
        }


        /// <summary>
        /// Clear(false) removes all earlier primitives before the redraw. The four lines form a
        /// rectangle from (-b1,-h2) to (b2,h1). For example, b1=100, b2=200, h1=300, h2=50 gives
        /// corners (-100,-50), (200,-50), (200,300) and (-100,300).
        /// </summary>
        private void CreateLines() {
            this.sdSketch.Clear(false);
            IfcSectionalProperties props = this.mData.Properties;

            this.DrawLine(new Line2(-props.b1, -props.h2, props.b2, -props.h2));
            this.DrawLine(new Line2(props.b2, -props.h2, props.b2, props.h1));
            this.DrawLine(new Line2(props.b2, props.h1, -props.b1, props.h1));
            this.DrawLine(new Line2(-props.b1, props.h1, -props.b1, -props.h2));
        }

        /// <summary>
        /// The 12 points lie at r·(cos iφ, sin iφ) with φ = 2π/12 = 30°, giving a small filled blue
        /// dodecagon. The first point is (0.025, 0).
        /// </summary>
        private void DrawOrigin(Vector2 o) {
            Poly2 p = new Poly2();
            int n = 12;
            double phi = 2.0 * Math.PI / n;
            double r = 0.025;
            for (int i = 0; i < n; i++) {

                p.AddPoint(new Vector2(r * Math.Cos(i * phi), r * Math.Sin(i * phi)));
            }
            SketchPolygon poly = new SketchPolygon(this.sdSketch, p);
            poly.LineProps.Width = 2f;
            poly.LineProps.LineColor = Color.Blue;
            poly.Filling.FillStyle = Torvolio.CyGUI.Drawing.FillStyle.Solid;
            this.sdSketch.AddPrimitive(poly);
        }

        /// <summary>
        /// Button "aktualisieren" recomputes and redraws from the modeler without comparing or
        /// pushing the edited properties.
        /// </summary>
        private void OnUpdate(object sender, EventArgs e) {
            this.DrawResults();
        }

        /// <summary>
        /// Gets fresh results from the modeler on every call. On null it returns before clearing,
        /// so the previous drawing stays. Otherwise it draws in layers: outline, section lines,
        /// contour polygons, red Z-axis lines, blue Y-axis lines, origin marker.
        /// </summary>
        private void DrawResults() {
            this.Res = this.mModeler.createSectionalLines(this.mData);
            if (this.Res == null) {
                return;
            }

            this.CreateLines();
            foreach (Line2 l in this.Res.Lines) {
                SketchLine sl = new SketchLine(this.sdSketch, l);
                sl.LineProps.Width = 1f;
                this.sdSketch.AddPrimitive(sl);
            }

            foreach (PsiThermContour contour in this.Res.Contours) {
                foreach (Poly2 p in contour.PolyList) {
                    SketchPolygon poly = new SketchPolygon(this.sdSketch, p);
                    poly.Filling.FillStyle = Torvolio.CyGUI.Drawing.FillStyle.Transparent;
                    // Alpha 100 keeps fills translucent; contours without a material fall back to
                    // orange.
                    poly.Filling.FillColor = contour.Material != null
                        ? Color.FromArgb(100, contour.Material.HeatColor)
                        : Color.FromArgb(100, Color.Orange);
                    this.sdSketch.AddPrimitive(poly);
                }
            }

            foreach (Line2 l in this.Res.ZAxis) {
                this.DrawCorridorLine(l, Color.Red);
            }
            foreach (Line2 l in this.Res.YAxis) {
                this.DrawCorridorLine(l, Color.Blue);
            }

            this.DrawOrigin(this.Res.Origin);
            // Fits the view to all primitives, with 10 as the margin argument, before showing.
            this.sdSketch.ZoomAll(10);
            this.sdSketch.ShowAll();
        }

        /// <summary>
        /// The XML string serves as a cheap change test. The modeler updates the block only when
        /// the text differs, and mStrOld is set before the call.
        /// </summary>
        private void UpdateResults() {
            if (!this.bUpdate) {
                return;
            }

            string str = this.mData.Properties.GetXmlString();
            if (string.Compare(this.mStrOld, str) != 0) {
                this.mStrOld = str;
                bool bChg = this.mModeler.ChangeSectionElement(this.mData.Block, this.mData.Properties, true);
                this.DrawResults();
            }
        }

        /// <summary>
        /// Keeps the sketch's virtual area equal to its visible size, then refits the drawing after
        /// each resize.
        /// </summary>
        private void sdSketch_SizeChanged(object sender, System.EventArgs e) {
            this.sdSketch.VirtualSize = this.sdSketch.Size;
            this.sdSketch.ZoomAll(10);
            this.sdSketch.ShowAll();
        }

        /// <summary>
        /// Rotation goes straight to the modeler's block, not through the properties. mStrOld is
        /// therefore untouched, and the next edit is compared against the pre-turn XML.
        /// </summary>
        private void OnTurn180(object sender, System.EventArgs e) {
            this.mModeler.SectionalElementTurn180(this.mData.Block, true);
            if (this.bUpdate) {
                this.DrawResults();
            }
        }

        /// <summary>
        /// Bound to btTurnLeft; it differs from the right-turn handler only in passing true as the
        /// second argument.
        /// </summary>
        private void TurnInView(object sender, System.EventArgs e) {
            bool b = this.mModeler.SectionalElementTurnInView(this.mData.Block, true, true);
            if (this.bUpdate) {
                this.DrawResults();
            }
        }

        /// <summary>
        /// Bound to btTurnRight; passes false where the left turn passes true.
        /// </summary>
        private void OnBtTurnRightClick(object sender, System.EventArgs e) {
            bool b = this.mModeler.SectionalElementTurnInView(this.mData.Block, false, true);
            if (this.bUpdate) {
                this.DrawResults();
            }
        }

        #endregion ctrl handler

        #region Vom Designer generierter Code

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			// Disposes the designer container, which owns the tooltip component.
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            this.ultraGroupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraLabel3 = new Infragistics.Win.Misc.UltraLabel();
            this.inDiaEdit = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel5 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel4 = new Infragistics.Win.Misc.UltraLabel();
            this.rightOuterEdit = new Torvolio.CyGUI.Controls.NumericEditor();
            this.leftOuterEdit = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel2 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel1 = new Infragistics.Win.Misc.UltraLabel();
            this.TopEdit = new Torvolio.CyGUI.Controls.NumericEditor();
            this.HeightEdit = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel8 = new Infragistics.Win.Misc.UltraLabel();
            this.btRePos = new Infragistics.Win.Misc.UltraButton();
            this.gbConnected = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraLabel7 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel6 = new Infragistics.Win.Misc.UltraLabel();
            this.botConEdit = new Torvolio.CyGUI.Controls.NumericEditor();
            this.topConEdit = new Torvolio.CyGUI.Controls.NumericEditor();
            this.btTurn180 = new Infragistics.Win.Misc.UltraButton();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.btTurnLeft = new Infragistics.Win.Misc.UltraButton();
            this.btTurnRight = new Infragistics.Win.Misc.UltraButton();
            this.sdSketch = new Torvolio.CyGUI.Sketches.SketchDynamic();
            this.btOK = new Infragistics.Win.Misc.UltraButton();
            this.btCancel = new Infragistics.Win.Misc.UltraButton();
            this.cbLayerWise = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).BeginInit();
            this.ultraGroupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.inDiaEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.rightOuterEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.leftOuterEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.TopEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.HeightEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gbConnected)).BeginInit();
            this.gbConnected.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.botConEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.topConEdit)).BeginInit();
            this.SuspendLayout();
            // 
            // ultraGroupBox1
            // 
            this.ultraGroupBox1.Controls.Add(this.ultraLabel3);
            this.ultraGroupBox1.Controls.Add(this.inDiaEdit);
            this.ultraGroupBox1.Controls.Add(this.ultraLabel5);
            this.ultraGroupBox1.Controls.Add(this.ultraLabel4);
            this.ultraGroupBox1.Controls.Add(this.rightOuterEdit);
            this.ultraGroupBox1.Controls.Add(this.leftOuterEdit);
            this.ultraGroupBox1.Controls.Add(this.ultraLabel2);
            this.ultraGroupBox1.Controls.Add(this.ultraLabel1);
            this.ultraGroupBox1.Controls.Add(this.TopEdit);
            this.ultraGroupBox1.Controls.Add(this.HeightEdit);
            this.ultraGroupBox1.Location = new System.Drawing.Point(13, 22);
            this.ultraGroupBox1.Margin = new System.Windows.Forms.Padding(4);
            this.ultraGroupBox1.Name = "ultraGroupBox1";
            this.ultraGroupBox1.Size = new System.Drawing.Size(205, 169);
            this.ultraGroupBox1.TabIndex = 18;
            this.ultraGroupBox1.Text = "Dimension";
            // 
            // ultraLabel3
            // 
            appearance1.TextVAlignAsString = "Middle";
            this.ultraLabel3.Appearance = appearance1;
            this.ultraLabel3.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.ultraLabel3.Location = new System.Drawing.Point(9, 140);
            this.ultraLabel3.Name = "ultraLabel3";
            this.ultraLabel3.Size = new System.Drawing.Size(88, 23);
            this.ultraLabel3.TabIndex = 23;
            this.ultraLabel3.Text = "Anschlusshöhe  oben";
            // 
            // inDiaEdit
            // 
            this.inDiaEdit.BackColor = System.Drawing.Color.Transparent;
            this.inDiaEdit.LabelWidth = 40;
            this.inDiaEdit.Location = new System.Drawing.Point(112, 138);
            this.inDiaEdit.MaxValue = 10000000D;
            this.inDiaEdit.MinValue = -10000000D;
            this.inDiaEdit.Name = "inDiaEdit";
            this.inDiaEdit.Size = new System.Drawing.Size(93, 21);
            this.inDiaEdit.TabIndex = 22;
            this.inDiaEdit.Value = 1;
            this.inDiaEdit.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MilliMeter;
            this.inDiaEdit.ValueChanging += new System.EventHandler(this.DataEdit_ValueChanged);
            // 
            // ultraLabel5
            // 
            appearance2.TextVAlignAsString = "Middle";
            this.ultraLabel5.Appearance = appearance2;
            this.ultraLabel5.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.ultraLabel5.Location = new System.Drawing.Point(9, 104);
            this.ultraLabel5.Name = "ultraLabel5";
            this.ultraLabel5.Size = new System.Drawing.Size(88, 23);
            this.ultraLabel5.TabIndex = 21;
            this.ultraLabel5.Text = "Außenmaß unten";
            // 
            // ultraLabel4
            // 
            appearance3.TextVAlignAsString = "Middle";
            this.ultraLabel4.Appearance = appearance3;
            this.ultraLabel4.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.ultraLabel4.Location = new System.Drawing.Point(9, 81);
            this.ultraLabel4.Name = "ultraLabel4";
            this.ultraLabel4.Size = new System.Drawing.Size(88, 23);
            this.ultraLabel4.TabIndex = 20;
            this.ultraLabel4.Text = "Boden 2";
            // 
            // rightOuterEdit
            // 
            this.rightOuterEdit.BackColor = System.Drawing.Color.Transparent;
            this.rightOuterEdit.LabelWidth = 40;
            this.rightOuterEdit.Location = new System.Drawing.Point(112, 106);
            this.rightOuterEdit.MaxValue = 10000000D;
            this.rightOuterEdit.MinValue = -10000000D;
            this.rightOuterEdit.Name = "rightOuterEdit";
            this.rightOuterEdit.Size = new System.Drawing.Size(93, 21);
            this.rightOuterEdit.TabIndex = 19;
            this.rightOuterEdit.Value = 1;
            this.rightOuterEdit.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MilliMeter;
            this.rightOuterEdit.ValueChanged += new System.EventHandler(this.DataEdit_ValueChanged);
            // 
            // leftOuterEdit
            // 
            this.leftOuterEdit.BackColor = System.Drawing.Color.Transparent;
            this.leftOuterEdit.LabelWidth = 40;
            this.leftOuterEdit.Location = new System.Drawing.Point(112, 81);
            this.leftOuterEdit.MaxValue = 10000000D;
            this.leftOuterEdit.MinValue = -10000000D;
            this.leftOuterEdit.Name = "leftOuterEdit";
            this.leftOuterEdit.Size = new System.Drawing.Size(93, 21);
            this.leftOuterEdit.TabIndex = 18;
            this.leftOuterEdit.Value = 1;
            this.leftOuterEdit.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MilliMeter;
            this.leftOuterEdit.ValueChanged += new System.EventHandler(this.DataEdit_ValueChanged);
            // 
            // ultraLabel2
            // 
            appearance4.TextVAlignAsString = "Middle";
            this.ultraLabel2.Appearance = appearance4;
            this.ultraLabel2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.ultraLabel2.Location = new System.Drawing.Point(9, 46);
            this.ultraLabel2.Name = "ultraLabel2";
            this.ultraLabel2.Size = new System.Drawing.Size(88, 23);
            this.ultraLabel2.TabIndex = 17;
            this.ultraLabel2.Text = "Außenmaß oben";
            // 
            // ultraLabel1
            // 
            appearance5.TextVAlignAsString = "Middle";
            this.ultraLabel1.Appearance = appearance5;
            this.ultraLabel1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.ultraLabel1.Location = new System.Drawing.Point(9, 22);
            this.ultraLabel1.Name = "ultraLabel1";
            this.ultraLabel1.Size = new System.Drawing.Size(88, 23);
            this.ultraLabel1.TabIndex = 16;
            this.ultraLabel1.Text = "Wandhöhe";
            // 
            // TopEdit
            // 
            this.TopEdit.BackColor = System.Drawing.Color.Transparent;
            this.TopEdit.LabelWidth = 40;
            this.TopEdit.Location = new System.Drawing.Point(112, 48);
            this.TopEdit.MaxValue = 10000000D;
            this.TopEdit.MinValue = -10000000D;
            this.TopEdit.Name = "TopEdit";
            this.TopEdit.Size = new System.Drawing.Size(93, 21);
            this.TopEdit.TabIndex = 15;
            this.TopEdit.Value = 1;
            this.TopEdit.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MilliMeter;
            this.TopEdit.ValueChanged += new System.EventHandler(this.DataEdit_ValueChanged);
            // 
            // HeightEdit
            // 
            this.HeightEdit.BackColor = System.Drawing.Color.Transparent;
            this.HeightEdit.LabelWidth = 40;
            this.HeightEdit.Location = new System.Drawing.Point(112, 22);
            this.HeightEdit.MaxValue = 10000000D;
            this.HeightEdit.MinValue = -10000000D;
            this.HeightEdit.Name = "HeightEdit";
            this.HeightEdit.Size = new System.Drawing.Size(93, 21);
            this.HeightEdit.TabIndex = 14;
            this.HeightEdit.Value = 1;
            this.HeightEdit.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MilliMeter;
            this.HeightEdit.ValueChanged += new System.EventHandler(this.DataEdit_ValueChanged);
            // 
            // ultraLabel8
            // 
            appearance6.TextVAlignAsString = "Middle";
            this.ultraLabel8.Appearance = appearance6;
            this.ultraLabel8.Location = new System.Drawing.Point(225, 3);
            this.ultraLabel8.Name = "ultraLabel8";
            this.ultraLabel8.Size = new System.Drawing.Size(100, 20);
            this.ultraLabel8.TabIndex = 22;
            this.ultraLabel8.Text = "Querschnitt";
            // 
            // btRePos
            // 
            this.btRePos.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btRePos.Location = new System.Drawing.Point(225, 481);
            this.btRePos.Name = "btRePos";
            this.btRePos.Size = new System.Drawing.Size(75, 23);
            this.btRePos.TabIndex = 23;
            this.btRePos.Text = "aktualisieren";
            this.btRePos.Click += new System.EventHandler(this.OnUpdate);
            // 
            // gbConnected
            // 
            this.gbConnected.Controls.Add(this.ultraLabel7);
            this.gbConnected.Controls.Add(this.ultraLabel6);
            this.gbConnected.Controls.Add(this.botConEdit);
            this.gbConnected.Controls.Add(this.topConEdit);
            this.gbConnected.Location = new System.Drawing.Point(13, 198);
            this.gbConnected.Name = "gbConnected";
            this.gbConnected.Size = new System.Drawing.Size(205, 81);
            this.gbConnected.TabIndex = 24;
            this.gbConnected.Text = "Anschlussprofil";
            // 
            // ultraLabel7
            // 
            appearance7.TextVAlignAsString = "Middle";
            this.ultraLabel7.Appearance = appearance7;
            this.ultraLabel7.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.ultraLabel7.Location = new System.Drawing.Point(9, 43);
            this.ultraLabel7.Name = "ultraLabel7";
            this.ultraLabel7.Size = new System.Drawing.Size(88, 23);
            this.ultraLabel7.TabIndex = 21;
            this.ultraLabel7.Text = "Außenmaß oben";
            // 
            // ultraLabel6
            // 
            appearance8.TextVAlignAsString = "Middle";
            this.ultraLabel6.Appearance = appearance8;
            this.ultraLabel6.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.ultraLabel6.Location = new System.Drawing.Point(9, 19);
            this.ultraLabel6.Name = "ultraLabel6";
            this.ultraLabel6.Size = new System.Drawing.Size(88, 23);
            this.ultraLabel6.TabIndex = 20;
            this.ultraLabel6.Text = "Wandhöhe";
            // 
            // botConEdit
            // 
            this.botConEdit.BackColor = System.Drawing.Color.Transparent;
            this.botConEdit.LabelWidth = 40;
            this.botConEdit.Location = new System.Drawing.Point(112, 45);
            this.botConEdit.MaxValue = 10000000D;
            this.botConEdit.MinValue = -10000000D;
            this.botConEdit.Name = "botConEdit";
            this.botConEdit.Size = new System.Drawing.Size(93, 21);
            this.botConEdit.TabIndex = 19;
            this.botConEdit.Value = 1;
            this.botConEdit.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MilliMeter;
            this.botConEdit.ValueChanged += new System.EventHandler(this.DataEdit_ValueChanged);
            // 
            // topConEdit
            // 
            this.topConEdit.BackColor = System.Drawing.Color.Transparent;
            this.topConEdit.LabelWidth = 40;
            this.topConEdit.Location = new System.Drawing.Point(112, 19);
            this.topConEdit.MaxValue = 10000000D;
            this.topConEdit.MinValue = -10000000D;
            this.topConEdit.Name = "topConEdit";
            this.topConEdit.Size = new System.Drawing.Size(93, 21);
            this.topConEdit.TabIndex = 18;
            this.topConEdit.Value = 1;
            this.topConEdit.ValueType = Torvolio.CyGUI.Controls.NumericValueType.MilliMeter;
            this.topConEdit.ValueChanged += new System.EventHandler(this.DataEdit_ValueChanged);
            // 
            // btTurn180
            // 
            this.btTurn180.Location = new System.Drawing.Point(50, 285);
            this.btTurn180.Name = "btTurn180";
            this.btTurn180.Size = new System.Drawing.Size(128, 32);
            this.btTurn180.TabIndex = 25;
            this.btTurn180.Text = "180° drehen";
            this.toolTip1.SetToolTip(this.btTurn180, "Querschnitt um 180° drehen");
            this.btTurn180.Click += new System.EventHandler(this.OnTurn180);
            // 
            // btTurnLeft
            // 
            appearance9.Image = _VTX.turn_left;
            appearance9.ImageHAlign = Infragistics.Win.HAlign.Center;
            this.btTurnLeft.Appearance = appearance9;
            this.btTurnLeft.Location = new System.Drawing.Point(13, 285);
            this.btTurnLeft.Name = "btTurnLeft";
            this.btTurnLeft.Size = new System.Drawing.Size(33, 32);
            this.btTurnLeft.TabIndex = 26;
            this.toolTip1.SetToolTip(this.btTurnLeft, "Ansicht QP 90° Links");
            this.btTurnLeft.Click += new System.EventHandler(this.TurnInView);
            // 
            // btTurnRight
            // 
            appearance10.Image = _VTX.turn_right;
            appearance10.ImageHAlign = Infragistics.Win.HAlign.Center;
            this.btTurnRight.Appearance = appearance10;
            this.btTurnRight.Location = new System.Drawing.Point(184, 285);
            this.btTurnRight.Name = "btTurnRight";
            this.btTurnRight.Size = new System.Drawing.Size(34, 32);
            this.btTurnRight.TabIndex = 27;
            this.toolTip1.SetToolTip(this.btTurnRight, "Ansicht QP 90° Rechts");
            this.btTurnRight.Click += new System.EventHandler(this.OnBtTurnRightClick);
            // 
            // sdSketch
            // 
            this.sdSketch.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.sdSketch.AutoScroll = true;
            this.sdSketch.AutoScrollMinSize = new System.Drawing.Size(494, 435);
            this.sdSketch.BackColor = System.Drawing.Color.White;
            this.sdSketch.DecimalPlaces = 3;
            this.sdSketch.Location = new System.Drawing.Point(224, 29);
            this.sdSketch.Name = "sdSketch";
            this.sdSketch.Size = new System.Drawing.Size(494, 435);
            this.sdSketch.TabIndex = 21;
            this.sdSketch.Text = "sdSketch";
            this.sdSketch.VirtualSize = new System.Drawing.Size(494, 435);
            this.sdSketch.SizeChanged += new System.EventHandler(this.sdSketch_SizeChanged);
            // 
            // btOK
            // 
            this.btOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btOK.Location = new System.Drawing.Point(604, 470);
            this.btOK.Name = "btOK";
            this.btOK.Size = new System.Drawing.Size(114, 36);
            this.btOK.TabIndex = 28;
            this.btOK.Text = "OK";
            // 
            // btCancel
            // 
            this.btCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btCancel.Location = new System.Drawing.Point(484, 470);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(114, 36);
            this.btCancel.TabIndex = 29;
            this.btCancel.Text = "Abbruch";
            // 
            // cbLayerWise
            // 
            this.cbLayerWise.AutoSize = true;
            this.cbLayerWise.Location = new System.Drawing.Point(12, 327);
            this.cbLayerWise.Name = "cbLayerWise";
            this.cbLayerWise.Size = new System.Drawing.Size(170, 17);
            this.cbLayerWise.TabIndex = 30;
            this.cbLayerWise.Text = "schichtenweise TWB Berechnung";
            this.cbLayerWise.UseVisualStyleBackColor = true;
            this.cbLayerWise.CheckedChanged += new System.EventHandler(this.DataEdit_ValueChanged);
            // 
            // IfcSectionDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(730, 514);
            this.Controls.Add(this.cbLayerWise);
            this.Controls.Add(this.btCancel);
            this.Controls.Add(this.btOK);
            this.Controls.Add(this.btTurnRight);
            this.Controls.Add(this.btTurnLeft);
            this.Controls.Add(this.btTurn180);
            this.Controls.Add(this.gbConnected);
            this.Controls.Add(this.btRePos);
            this.Controls.Add(this.ultraLabel8);
            this.Controls.Add(this.sdSketch);
            this.Controls.Add(this.ultraGroupBox1);
            this.MinimizeBox = false;
            this.Name = "IfcSectionDialog";
            this.ShowIcon = false;
            this.Text = "Leibung definieren";
            this.Load += new System.EventHandler(this.OnLoad);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).EndInit();
            this.ultraGroupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.inDiaEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.rightOuterEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.leftOuterEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.TopEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.HeightEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gbConnected)).EndInit();
            this.gbConnected.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.botConEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.topConEdit)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		#endregion
        /// <summary>
        /// Selects the dialog's presentation; the numeric values 0 and 1 are explicit.
        /// </summary>
        public enum eModus { 
            define = 0,
            export = 1        
        }
    }
}
