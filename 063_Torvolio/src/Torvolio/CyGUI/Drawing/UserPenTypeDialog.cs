/*
 * A dialog for creating or editing a user line type as a list of (dash length, gap) pairs. It
 * works in one of two modes: a relative pattern of whole units in UserLinePattern, or a
 * fixed-length pattern in UserFixedLinePattern whose values are shown multiplied by 1000 with an
 * "mm" suffix. The constructor works on a copy of the chosen LineProperties.UserLines entry, or on
 * a blank one, so nothing global changes until the dialog finishes without cancelling. Each add,
 * edit or delete rewrites the pattern array and then calls DrawPattern or DrawFixedLength. These
 * rebuild the bitmap preview, the segment list and the sketch of black and white rectangles.
 * Delete and edit read values back from the list rows, so the rows must mirror the array pair for
 * pair.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyGUI.Drawing
{
    public class UserPenTypeDialog : CyDialog
    {
        /// <summary>
        /// An index of -1 means a new line; any other value must be a valid position in
        /// LineProperties.UserLines.
        /// </summary>
        public UserPenTypeDialog(int index = -1, bool allowFixedLength = true)
        {
            _index = index;
            _allowFixedLength = allowFixedLength;
            InitializeComponent();
            if (index > -1)
            {
                _lineData = new LineData(LineProperties.UserLines[index]);
                // The copy keeps the original's LineGuid, so it still identifies the same user
                // line.
                _lineData.LineGuid = LineProperties.UserLines[index].LineGuid;
                txtName.Text = _lineData.Name;
            }
            else
            {
                _lineData = new LineData();
            }
     
            // The preview is forced to 4 pixels high before the bitmap is created, so both draw
            // methods work with image.Height = 4.
            pbLinePreview.Height = 4;
            image = new Bitmap(pbLinePreview.Width, pbLinePreview.Height);
            // The designed sketch size is remembered because DrawPattern resizes sketchSegment and
            // needs the original bounds on every redraw.
            _sketchHeight = sketchSegment.Height;
            _sketchWidth = sketchSegment.Width;

            if(_lineData.FixedLength) {
                DrawFixedLength();
                chkFixedSementLength.Checked = true;
            } else {
                DrawPattern();
            }
            // The mode can be chosen only for a new line, and btnNewSegment also locks it once the
            // first segment exists.
            chkFixedSementLength.Enabled = allowFixedLength && (index < 0);
            btnEditSegment.Enabled = false;
            btnDeleteSegment.Enabled = false;
        }

        /// <summary>
        /// Draws the relative pattern. A null or one-element pattern clears the preview, the list
        /// and the sketch. Element values are truncated to whole units before they are summed: {4,
        /// 2} gives a total of 6.
        /// </summary>
        private void DrawPattern()
        {
            if (_lineData.UserLinePattern == null || _lineData.UserLinePattern.Length == 1)
            {
                sketchSegment.Clear(true);
                listViewSegments.Items.Clear();
                pbLinePreview.Image = null;
                return;
            }

            int totalLength = 0;
            foreach (float f in _lineData.UserLinePattern)
            {
                totalLength += (int)f;
            }

            // Each unit is drawn image.Height pixels wide, so this counts whole repeats of the
            // pattern: width 300, total 6 and height 4 give 300 / 6 / 4 = 12 repeats of 24 pixels.
            // Columns beyond 288 are not painted by this call.
            int segments = totalLength > 0 ? (image.Width / totalLength / image.Height) : 0;
            bool visible = true;
            int imageWidthCounter = 0;

            
            // One sketch unit is as wide as the sketch is high. If that overflows the original
            // width, the height shrinks to fit: height 30, width 300 and total 12 give 360 > 300,
            // so the height becomes 25 and the width 25 * 12 = 300.
            int pbWidth = _sketchHeight * totalLength;
            if(pbWidth > _sketchWidth)
            {
                sketchSegment.Height = Util.RoundToInt(_sketchHeight * ((double)_sketchWidth / pbWidth));
            }
            sketchSegment.Width = sketchSegment.Height * totalLength;
            // World size equals pixel size, so the rectangle coordinates below are plain pixels.
            sketchSegment.WorldHeight = sketchSegment.Height;
            sketchSegment.WorldWidth = sketchSegment.Width;                     
            sketchSegment.AutoScroll = false;
            sketchSegment.Clear(true);

            for (int i = 0; i < segments; i++)
            {
                for (int seg = 0; seg < _lineData.UserLinePattern.Length; seg++)
                {
                    int length = (int)_lineData.UserLinePattern[seg];
                    // Dashes are black and gaps white. Because every pattern holds whole pairs,
                    // the alternating flag returns to black at the start of each repeat.
                    for (int l = 0; l < length * image.Height; l++)
                    {
                        for (int h = 0; h < image.Height; h++)
                        {                        
                            if ((imageWidthCounter + l) >= image.Width) break;
                            image.SetPixel(imageWidthCounter + l, h, visible ? Color.Black : Color.White);
                             
                        }
                    }
                    imageWidthCounter += length * image.Height;
                    visible = !visible;
                }
            }
            pbLinePreview.Image = image;
            listViewSegments.Items.Clear();
            int boundsWidthCount = 0;
            // One row per pair, holding the ordinal label, the dash length and the gap as plain
            // integers. btnEditSegment_Click and btnDeleteSegment_Click parse these texts back.
            for (int seg = 0; seg < _lineData.UserLinePattern.Length; seg += 2)
            {  
                int bndisLength = (int)_lineData.UserLinePattern[seg];
                int bndLength = (int)_lineData.UserLinePattern[seg + 1];            
                ListViewItem item = new ListViewItem(Resources.Strings.strSegment + ((seg / 2) + 1));
                ListViewItem.ListViewSubItem subitem = new ListViewItem.ListViewSubItem(item, bndisLength.ToString());
                item.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(item, bndLength.ToString());
                item.SubItems.Add(subitem);
                listViewSegments.Items.Add(item);
                // The pixel width per unit is truncated before it is multiplied: world width 300,
                // total 12 and dash 4 give 25 * 4 = 100. When the width is not a multiple of the
                // total, the rectangles stop short of the right edge.
                int boundsWidth = (int)((double)sketchSegment.WorldWidth / totalLength) * bndisLength;
                Rect2 invisibleBounds = new Rect2(new Vector2(boundsWidthCount, 0.0),boundsWidth,sketchSegment.Height);
                boundsWidthCount += boundsWidth;
                SketchPolygon segmentInvisible = new SketchPolygon(sketchSegment, invisibleBounds.CreatePolygon());
                segmentInvisible.Filling.FillStyle = FillStyle.Solid;
                segmentInvisible.Filling.FillColor = Color.Black;
                segmentInvisible.Filling.BackColor = Color.Black;
                sketchSegment.AddPrimitive(segmentInvisible);

                boundsWidth = (int)((double)sketchSegment.WorldWidth / totalLength) * bndLength;
                segmentInvisible.Transformation.OffsetX = 0;
                invisibleBounds = new Rect2(new Vector2(boundsWidthCount, 0.0), boundsWidth, sketchSegment.Height);
                segmentInvisible = new SketchPolygon(sketchSegment, invisibleBounds.CreatePolygon());
                segmentInvisible.Filling.FillStyle = FillStyle.Solid;
                segmentInvisible.Filling.FillColor = Color.White;
                boundsWidthCount += boundsWidth;
                sketchSegment.AddPrimitive(segmentInvisible);       
                
            }
        }
        /// <summary>
        /// Draws the fixed-length pattern. It also replaces UserLinePattern with each element's
        /// share of 50 units, rounded: {0.01, 0.005} gives {33, 17}. UserPenStyleComboBox then has
        /// a relative dash pattern to preview.
        /// </summary>
        private void DrawFixedLength()
        {
            if (_lineData.UserFixedLinePattern == null || _lineData.UserFixedLinePattern.Length == 1)
            {
                sketchSegment.Clear(true);
                listViewSegments.Items.Clear();
                pbLinePreview.Image = null;
                return;
            }

            double totalLength = 0;
            double minimum = double.MaxValue;
            foreach (double f in _lineData.UserFixedLinePattern)
            {
                if (f < minimum) minimum = f;
                totalLength += f;          
            }
            _lineData.UserLinePattern = new float[_lineData.UserFixedLinePattern.Length];
            for (int i = 0; i < _lineData.UserFixedLinePattern.Length; i++)
            {
               int l = Util.RoundToInt(50 * (_lineData.UserFixedLinePattern[i] / totalLength));
              _lineData.UserLinePattern[i] = l;

            }

            sketchSegment.WorldHeight = sketchSegment.Height;
            sketchSegment.WorldWidth = sketchSegment.Width;
            sketchSegment.AutoScroll = false;
            sketchSegment.Clear(true);
            int imageWidthCounter = 0;

            // The preview shows six repeats. Each element takes its share of the sketch width
            // divided by six: a share of 2/3 of 300 pixels gives 200 / 6 = 33 pixels.
            int segments = 6;
            for (int i = 0; i < segments; i++)
            {
                bool visible = true;
                for (int seg = 0; seg < _lineData.UserFixedLinePattern.Length; seg++)
                {                
                    int length = (int)((_lineData.UserFixedLinePattern[seg] / totalLength) * sketchSegment.Width) / segments;                
                    for (int l = imageWidthCounter; l < imageWidthCounter + length; l++)
                    {
                        for (int h = 0; h < image.Height; h++)
                        {
                            if (l >= image.Width) break;
                            image.SetPixel(l, h, visible ? Color.Black : Color.White);

                        }
                    }
                    visible = !visible;
                    imageWidthCounter += length;
                }
            }
            pbLinePreview.Image = image;
            listViewSegments.Items.Clear();
            int boundsWidthCount = 0;
            for (int seg = 0; seg < _lineData.UserFixedLinePattern.Length; seg += 2)
            {
                // The rectangle width is the element's share of the sketch width, truncated to
                // whole pixels.
                int bndWidth = (int)((_lineData.UserFixedLinePattern[seg] / totalLength) * sketchSegment.Width);
                double bndisLength = _lineData.UserFixedLinePattern[seg];
                double bndLength = _lineData.UserFixedLinePattern[seg + 1];
                ListViewItem item = new ListViewItem(ResourceHelper.GetString("strSegment") + ((seg / 2) + 1));
                ListViewItem.ListViewSubItem subitem = new ListViewItem.ListViewSubItem(item, (1000 * bndisLength).ToString() + " mm");
                // The sub-item Name holds the bare millimetre number, without the unit suffix, for
                // the edit and delete handlers to parse.
                subitem.Name = (1000 * bndisLength).ToString();
                item.SubItems.Add(subitem);
                subitem = new ListViewItem.ListViewSubItem(item, (1000 * bndLength).ToString() + "mm");
                subitem.Name = (1000 * bndLength).ToString();
                item.SubItems.Add(subitem);
                listViewSegments.Items.Add(item);
                int boundsWidth = (int)((double)bndWidth / sketchSegment.WorldWidth * sketchSegment.WorldWidth);
                Rect2 invisibleBounds = new Rect2(new Vector2(boundsWidthCount, 0.0), boundsWidth, sketchSegment.Height);
                boundsWidthCount += boundsWidth;
                SketchPolygon segmentInvisible = new SketchPolygon(sketchSegment, invisibleBounds.CreatePolygon());
                segmentInvisible.Filling.FillStyle = FillStyle.Solid;
                segmentInvisible.Filling.FillColor = Color.Black;
                segmentInvisible.Filling.BackColor = Color.Black;
                sketchSegment.AddPrimitive(segmentInvisible);

                boundsWidth = (int)((double)(int)(_lineData.UserFixedLinePattern[seg + 1] / totalLength * sketchSegment.Width) / sketchSegment.WorldWidth * sketchSegment.WorldWidth);
                segmentInvisible.Transformation.OffsetX = 0;
                invisibleBounds = new Rect2(new Vector2(boundsWidthCount, 0.0), boundsWidth, sketchSegment.Height);
                segmentInvisible = new SketchPolygon(sketchSegment, invisibleBounds.CreatePolygon());
                segmentInvisible.Filling.FillStyle = FillStyle.Solid;
                segmentInvisible.Filling.FillColor = Color.White;
                boundsWidthCount += boundsWidth;
                sketchSegment.AddPrimitive(segmentInvisible);

            }
        }

        private void listViewSegments_BeforeLabelEdit(object sender, LabelEditEventArgs e)
        {
                   
        }

        /// <summary>
        /// Appends one (length, distance) pair from the matching input dialog to a copy of the
        /// current array, one pair longer; a null array starts a two-element pattern. Adding a
        /// segment locks the mode checkbox so the pattern type cannot change afterwards.
        /// </summary>
        private void btnNewSegment_Click(object sender, EventArgs e)
        {
            if (chkFixedSementLength.Checked)
            {
                SegmentDistanceDialog dlg = new SegmentDistanceDialog();
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    double[] newArray = new double[((_lineData?.UserFixedLinePattern?.Length ?? 0) + 2)];
                    if (_lineData != null) {
                        for (int i = 0; i < _lineData.UserFixedLinePattern?.Length; i++) {
                            newArray[i] = _lineData.UserFixedLinePattern[i];
                        }
                    }
                    // These dialog values go into the array unscaled, while btnEditSegment_Click
                    // fills the same dialog with the shown millimetre value divided by 1000.
                    newArray[newArray.Length - 2] = dlg.Length;
                    newArray[newArray.Length - 1] = dlg.Distance;
                    if (_lineData != null) _lineData.UserFixedLinePattern = newArray;
                    chkFixedSementLength.Enabled = false;
                    DrawFixedLength();
                }    
            }
            else
            {
                SegmentDialog dlg = new SegmentDialog();
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    float[] newArray = new float[((_lineData?.UserLinePattern?.Length ?? 0) + 2)];
                    if (_lineData != null) {
                        for (int i = 0; i < _lineData.UserLinePattern?.Length; i++) {
                            newArray[i] = _lineData.UserLinePattern[i];
                        }
                    }
                    newArray[newArray.Length - 2] = dlg.Length;
                    newArray[newArray.Length - 1] = dlg.Distance;
                    if (_lineData != null) _lineData.UserLinePattern = newArray;
                    chkFixedSementLength.Enabled = false;
                    DrawPattern();
                }
            }          
        }

        /// <summary>
        /// The preview bitmap is disposed on every outcome, including Cancel, which leaves
        /// LineProperties untouched.
        /// </summary>
        private void UserPenTypeDialog_FinishingDialog(object sender, CyFinishDialogEventArgs e)
        {
            image?.Dispose();
            if(e.Result == DialogResult.Cancel) {
                return;
            }    
            
            _lineData.IsDefault = false;
            _lineData.Name = txtName.Text;
            _lineData.FixedLength = chkFixedSementLength.Checked;
            // When editing an existing entry with a non-empty relative pattern, a predefined line
            // is first added as a new user line under a fresh GUID. The working copy's values are
            // then copied into the original slot and the user types are written.
            if (_index > -1 && _lineData.UserLinePattern.Length > 0) {
                if (_lineData.IsPreDefined) {
                    _lineData.IsPreDefined = false;
                    _lineData.LineGuid = Guid.NewGuid();
                    LineProperties.AddUserLinePen(_lineData);
                }
                LineProperties.UserLines[_index].CopyValuesFrom(_lineData);
                LineProperties.WriteUserTypes(_lineData.IsPreDefined);
                return;
              }
            // A new line is stored only if either pattern has elements, so a line with no segments
            // is discarded.
            if((_lineData.UserLinePattern != null && _lineData.UserLinePattern.Length > 0) || (_lineData.UserFixedLinePattern != null && _lineData.UserFixedLinePattern.Length > 0)) {
                LineProperties.AddUserLinePen(_lineData);
            }
        }
        /// <summary>
        /// Acts on the first checked row only. Row i corresponds to array elements 2i and 2i + 1.
        /// </summary>
        private void btnEditSegment_Click(object sender, EventArgs e)
        {
            if (listViewSegments.CheckedItems.Count == 0) return;
            ListViewItem item = listViewSegments.CheckedItems[0];
            if (chkFixedSementLength.Checked)
            {
                // In fixed mode the millimetre numbers are read from the sub-item Names and
                // divided by 1000 for the dialog, undoing the scaling done in DrawFixedLength.
                double.TryParse(item.SubItems[1].Name, out double dis);           
                double.TryParse(item.SubItems[2].Name, out double bnd);
                SegmentDistanceDialog dlg = new SegmentDistanceDialog();
                dlg.Length = dis / 1000.0;
                dlg.Distance = bnd / 1000.0;
                if (dlg.ShowDialog(this) == DialogResult.OK)
                {
                    _lineData.UserFixedLinePattern[listViewSegments.CheckedItems[0].Index * 2] = dlg.Length;
                    _lineData.UserFixedLinePattern[listViewSegments.CheckedItems[0].Index * 2 + 1] = dlg.Distance;
                    DrawFixedLength();           
                }
                
            }
            else
            {

                // A failed parse leaves the value at 0 in the dialog.
                Int32.TryParse(item.SubItems[1].Text, out int dis);
                Int32.TryParse(item.SubItems[2].Text, out int bnd);
                SegmentDialog dlg = new SegmentDialog();
                dlg.Length = dis;
                dlg.Distance = bnd;
                dlg.Text = listViewSegments.CheckedItems[0].Text;
                if (dlg.ShowDialog(this) == DialogResult.OK)
                {
                    _lineData.UserLinePattern[listViewSegments.CheckedItems[0].Index * 2] = dlg.Length;
                    _lineData.UserLinePattern[listViewSegments.CheckedItems[0].Index * 2 + 1] = dlg.Distance;
                    DrawPattern();
                }

            }
        }
        /// <summary>
        /// Removes all checked rows, then rebuilds the pattern array from the remaining rows in
        /// order. The rows are the source of the new values, so every element is overwritten after
        /// the resize.
        /// </summary>
        private void btnDeleteSegment_Click(object sender, EventArgs e)
        {         
            if (listViewSegments.CheckedItems.Count == 0) return;
            while (listViewSegments.CheckedItems.Count > 0)
            {
                listViewSegments.Items.Remove(listViewSegments.CheckedItems[0]);
            }
            if (chkFixedSementLength.Checked)
            {             
                double[] newArray = _lineData.UserFixedLinePattern;
                Array.Resize(ref newArray, listViewSegments.Items.Count * 2);
                int listPosition = 0;
                foreach (ListViewItem item in listViewSegments.Items)
                {                  
                    // Fixed values are read from the Names and converted back from millimetres by
                    // dividing by 1000.
                    newArray[listPosition++] = double.Parse(item.SubItems[1].Name) / 1000.0;
                    newArray[listPosition++] = double.Parse(item.SubItems[2].Name) / 1000.0;                 
                }
                _lineData.UserFixedLinePattern = newArray;
                DrawFixedLength();
                return;
            }
            float[] newarray = _lineData.UserLinePattern;
            Array.Resize(ref newarray, listViewSegments.Items.Count * 2);
            int lv = 0;
            foreach(ListViewItem item in listViewSegments.Items) {
                newarray[lv++] = int.Parse(item.SubItems[1].Text);
                newarray[lv++] = int.Parse(item.SubItems[2].Text);
            }
            _lineData.UserLinePattern = newarray;
            DrawPattern();
        }

        /// <summary>
        /// Edit and delete are enabled exactly when at least one row is checked.
        /// </summary>
        private void listViewSegments_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            btnDeleteSegment.Enabled = listViewSegments.CheckedItems.Count > 0;
            btnEditSegment.Enabled = listViewSegments.CheckedItems.Count > 0;
        }

        protected override void Dispose(bool disposing) {
            if(disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(UserPenTypeDialog));
            this.grpSegments = new GroupBox();
            this.chkFixedSementLength = new CheckBox();
            this.label2 = new Label();
            this.txtName = new TextBox();
            this.btnDeleteSegment = new Button();
            this.btnEditSegment = new Button();
            this.btnNewSegment = new Button();
            this.listViewSegments = new ListView();
            this.columnHeader2 = new ColumnHeader();
            this.columnHeader4 = new ColumnHeader();
            this.columnHeader1 = new ColumnHeader();
            this.lblLayoutPreview = new Label();
            this.sketchSegment = new SketchDynamic();
            this.groupPreview = new GroupBox();
            this.label1 = new Label();
            this.pbLinePreview = new PictureBox();
            this.grpSegments.SuspendLayout();
            this.groupPreview.SuspendLayout();
            ((ISupportInitialize)(this.pbLinePreview)).BeginInit();
            this.SuspendLayout();
            // 
            // grpSegments
            // 
            this.grpSegments.Controls.Add(this.chkFixedSementLength);
            this.grpSegments.Controls.Add(this.label2);
            this.grpSegments.Controls.Add(this.txtName);
            this.grpSegments.Controls.Add(this.btnDeleteSegment);
            this.grpSegments.Controls.Add(this.btnEditSegment);
            this.grpSegments.Controls.Add(this.btnNewSegment);
            this.grpSegments.Controls.Add(this.listViewSegments);
            resources.ApplyResources(this.grpSegments, "grpSegments");
            this.grpSegments.Name = "grpSegments";
            this.grpSegments.TabStop = false;
            // 
            // chkFixedSementLength
            // 
            resources.ApplyResources(this.chkFixedSementLength, "chkFixedSementLength");
            this.chkFixedSementLength.Name = "chkFixedSementLength";
            this.chkFixedSementLength.UseVisualStyleBackColor = true;
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "lblName");
            this.label2.Name = "lblName";
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            // 
            // btnDeleteSegment
            // 
            resources.ApplyResources(this.btnDeleteSegment, "btnDeleteSegment");
            this.btnDeleteSegment.Name = "btnDeleteSegment";
            this.btnDeleteSegment.UseVisualStyleBackColor = true;
            this.btnDeleteSegment.Click += new EventHandler(this.btnDeleteSegment_Click);
            // 
            // btnEditSegment
            // 
            resources.ApplyResources(this.btnEditSegment, "btnEditSegment");
            this.btnEditSegment.Name = "btnEditSegment";
            this.btnEditSegment.UseVisualStyleBackColor = true;
            this.btnEditSegment.Click += new EventHandler(this.btnEditSegment_Click);
            // 
            // btnNewSegment
            // 
            resources.ApplyResources(this.btnNewSegment, "btnNewSegment");
            this.btnNewSegment.Name = "btnNewSegment";
            this.btnNewSegment.UseVisualStyleBackColor = true;
            this.btnNewSegment.Click += new EventHandler(this.btnNewSegment_Click);
            // 
            // listViewSegments
            // 
            this.listViewSegments.CheckBoxes = true;
            this.listViewSegments.Columns.AddRange(new ColumnHeader[] {
            this.columnHeader2,
            this.columnHeader4,
            this.columnHeader1});
            this.listViewSegments.GridLines = true;
            this.listViewSegments.HeaderStyle = ColumnHeaderStyle.Nonclickable;
            this.listViewSegments.LabelEdit = true;
            resources.ApplyResources(this.listViewSegments, "listViewSegments");
            this.listViewSegments.MultiSelect = false;
            this.listViewSegments.Name = "listViewSegments";
            this.listViewSegments.UseCompatibleStateImageBehavior = false;
            this.listViewSegments.View = View.Details;
            this.listViewSegments.BeforeLabelEdit += new LabelEditEventHandler(this.listViewSegments_BeforeLabelEdit);
            this.listViewSegments.ItemChecked += new ItemCheckedEventHandler(this.listViewSegments_ItemChecked);
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnDesc");
            // 
            // columnHeader4
            // 
            resources.ApplyResources(this.columnHeader4, "clmHeaderLength");
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "cmlHeaderDisrtance");
            // 
            // lblLayoutPreview
            // 
            resources.ApplyResources(this.lblLayoutPreview, "lblLayout");
            this.lblLayoutPreview.Name = "lblLayout";
            // 
            // sketchSegment
            // 
            resources.ApplyResources(this.sketchSegment, "sketchSegment");
            this.sketchSegment.BackColor = Color.White;
            this.sketchSegment.DecimalPlaces = 4;
            this.sketchSegment.Name = "sketchSegment";
            this.sketchSegment.VirtualSize = new Size(328, 30);
            // 
            // groupPreview
            // 
            this.groupPreview.Controls.Add(this.label1);
            this.groupPreview.Controls.Add(this.lblLayoutPreview);
            this.groupPreview.Controls.Add(this.sketchSegment);
            this.groupPreview.Controls.Add(this.pbLinePreview);
            resources.ApplyResources(this.groupPreview, "groupPreview");
            this.groupPreview.Name = "groupPreview";
            this.groupPreview.TabStop = false;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "lblLinePreview");
            this.label1.Name = "lblLinePreview";
            // 
            // pbLinePreview
            // 
            resources.ApplyResources(this.pbLinePreview, "pblinePreview");
            this.pbLinePreview.Name = "pblinePreview";
            this.pbLinePreview.TabStop = false;
            // 
            // UserPenTypeDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.grpSegments);
            this.Controls.Add(this.groupPreview);
            this.Name = "UserPenTypeDialog";
            this.FinishingDialog += new CyFinishDialogEventHandler(this.UserPenTypeDialog_FinishingDialog);
            this.Controls.SetChildIndex(this.groupPreview, 0);
            this.Controls.SetChildIndex(this.grpSegments, 0);
            this.grpSegments.ResumeLayout(false);
            this.grpSegments.PerformLayout();
            this.groupPreview.ResumeLayout(false);
            this.groupPreview.PerformLayout();
            ((ISupportInitialize)(this.pbLinePreview)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// -1 when a new line is being created; otherwise the slot in LineProperties.UserLines that
        /// receives the edited values.
        /// </summary>
        private int _index;
        private bool _allowFixedLength;
        /// <summary>
        /// The working copy that every handler edits; it reaches LineProperties only in
        /// UserPenTypeDialog_FinishingDialog.
        /// </summary>
        private LineData _lineData;
        /// <summary>
        /// Created once in the constructor, shared by both draw methods, and disposed when the
        /// dialog finishes.
        /// </summary>
        private Bitmap image;
        private IContainer components;
        /// <summary>
        /// The sketch size as laid out by InitializeComponent, used by DrawPattern to fit each
        /// redraw.
        /// </summary>
        private int _sketchWidth;
        private int _sketchHeight;
        private GroupBox grpSegments;
        private PictureBox pbLinePreview;
        private GroupBox groupPreview;
        private ListView listViewSegments;
        private ColumnHeader columnHeader4;
        private ColumnHeader columnHeader1;

        private ColumnHeader columnHeader2;
        private Button btnNewSegment;
        private Button btnDeleteSegment;
        private SketchDynamic sketchSegment;
        private Label lblLayoutPreview;
        private Label label1;
        private Button btnEditSegment;
        private Label label2;
        private TextBox txtName;
        private CheckBox chkFixedSementLength;
    }
}
