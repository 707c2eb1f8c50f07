/*
 * An owner-drawn drop-down list that offers every PenStyle value, followed by the user-defined
 * LineData entries from LineProperties.UserLines, and paints each one as a sample line. The list
 * is built only in EndInit, so the control stays empty unless it goes through ISupportInitialize.
 * AllowFixedLength must be set before EndInit to include fixed-length user lines. SelectedPenStyle
 * accepts either a PenStyle or a LineData, matching line data by LineGuid, and reports Solid when
 * nothing is selected.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;


namespace Torvolio.CyGUI.Drawing
{
    [ToolboxItem(true)]
    public class UserPenStyleComboBox : ComboBox, ISupportInitialize
    {
        #region --- Properties  ---
        [Description("Determines if V2Dobject based patterns are allowed or not.")]
        [DefaultValue(false)]
        [Category("Layout")]
        [Browsable(true)]
        public bool AllowFixedLength { get; set; }
        #endregion

        #region --- Construction and Destruction  ---
        public UserPenStyleComboBox()
        {
            InitializeComponent();
            // DropDownList prevents typed text, and owner-draw mode routes every item through
            // OnDrawItem instead of text rendering.
            base.DropDownStyle = ComboBoxStyle.DropDownList;
            base.DrawMode = DrawMode.OwnerDrawVariable;
        }
        #endregion
        public void BeginInit()
        {
        }
        public void EndInit()
        {
            UpdateItems();
        }
        /// <summary>
        /// Rebuilds Items from scratch, so the enum values always occupy indices 0 to
        /// DefaultPenStylesCount - 1 and the user lines follow them.
        /// </summary>
        private void UpdateItems()
        {
            this.Items.Clear();
            Array aP = Enum.GetValues(typeof(PenStyle));
            int dropDowHeight;
            int restricted;
            int itemsHeight;
            foreach (var o in aP) {
                this.Items.Add(o);
            }
            this.DefaultPenStylesCount = aP.Length;
            if (LineProperties.UserLines != null) {
                foreach (LineData lineData in LineProperties.UserLines) {
                    // A fixed-length user line is skipped only when AllowFixedLength is false.
                    if (!(lineData.FixedLength && !AllowFixedLength)) {
                        this.Items.Add(lineData);
                    }
                }
            }
            // The available height comes from the grandparent container, else the parent, else
            // 100.
            dropDowHeight = Parent?.Parent?.Height ?? Parent?.Height ?? 100;
            // The space left below the control. For example, a container 300 high, the control at
            // Y 50 and 21 high, inside a panel at Y 40, gives 300 - 50 - 21 - 40 = 189. Twenty
            // items of height 15 (300) would exceed that, so the drop-down becomes 189 high.
            restricted = dropDowHeight - this.Location.Y - this.Height;
            restricted -= this.Parent?.Parent != null ? this.Parent.Location.Y : 0;
            itemsHeight = this.ItemHeight * this.Items.Count;
            // Math.Max keeps the height at least 1 when there are no items or the control sits
            // below the container's bottom edge.
            this.DropDownHeight = Math.Max(1, itemsHeight < restricted ? itemsHeight : restricted);
        }      
        public int DefaultPenStylesCount
        {
            get;
            private set;
        }
        [Description("Retrieves the currently selected PenStyle.")]
        [DefaultValue(typeof (PenStyle), "Solid")]
        [Browsable(false)]
        public object SelectedPenStyle
        {
            set
            {              
                // A PenStyle is assigned directly as the selected item, and no user line is
                // searched.
                if(value is PenStyle) {
                    if (SelectedItem == null || SelectedItem != value) {
                        SelectedItem = value;
                    }
                    return;
                }
                // Selects the first LineData item whose LineGuid equals the given one; any value
                // that is neither PenStyle nor LineData leaves the selection unchanged.
                foreach (object lineData in Items)
                {
                    LineData ld = lineData as LineData;                 
                    if (ld != null && value is LineData)
                    {
                        LineData l = (LineData)value;
                        if(ld.FixedLength && l.FixedLength) {
                            try {
                                if(ld.LineGuid == l.LineGuid) {
                                    SelectedItem = lineData;
                                    return;
                                }
                            } catch {

                            }
                        }
                        
                        if (ld.LineGuid == ((LineData)value).LineGuid)
                        {
                            SelectedItem = lineData;
                            return;
                        }                     
                    }         
                }       
            }


            get 
            {
                // An empty selection is reported as Solid, which matches the DefaultValue
                // attribute.
                if (SelectedItem == null) return PenStyle.Solid;                
                return SelectedItem; 
            }      
        }

        /// <summary>
        /// Hidden from designer serialization because the items are always generated at runtime by
        /// UpdateItems.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new ComboBox.ObjectCollection Items
        {
            get { return base.Items; }
        }
        /// <summary>
        /// Every row gets a black 0.5-wide sample pen. A LineData row uses its UserLinePattern
        /// directly as the dash pattern, and a PenStyle row is styled through SetPenStyle. The line
        /// runs across the vertical middle: bounds with Top 20 and Height 15 give y = 20 + 7 = 27.
        /// </summary>
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            if (e.Index > -1)
            {
                if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
                {                    
                    e.Graphics.FillRectangle(Brushes.LightSteelBlue, e.Bounds);
                }
                else
                {
                    e.Graphics.FillRectangle(Brushes.White, e.Bounds);
                }

                LineProperties lineProps = new LineProperties();
                lineProps.LineColor = Color.Black;   
                lineProps.LineStyle = LineStyle.Solid;
                lineProps.Width = 0.5f;
                using (Pen p = lineProps.CreatePen(e.Graphics))
                {
                    if (this.Items[e.Index] is LineData)
                    {
                        p.DashPattern = ((LineData)this.Items[e.Index]).UserLinePattern;                        
                    }
                    else
                    {
                        lineProps.PenStyle = (PenStyle) this.Items[e.Index];
                        lineProps.SetPenStyle(p);
                    }                 
                    if(p != null) {
                        e.Graphics.DrawLine(p, e.Bounds.Left, e.Bounds.Top + (int)(0.5 * e.Bounds.Height), e.Bounds.Right, e.Bounds.Top + (int)(0.5 * e.Bounds.Height));              
                    }                 
                }
            }
            base.OnDrawItem(e);
        }
        /// <summary>
        /// The 400 drop-down height here is replaced whenever UpdateItems runs.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // UserPenStyleComboBox
            // 
            this.DropDownHeight = 400;
            this.IntegralHeight = false;
            this.ResumeLayout(false);
        }
    }
}
