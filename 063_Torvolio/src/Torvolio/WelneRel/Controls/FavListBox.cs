using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.PrilaZo.IO;

namespace Torvolio.WelneRel.Controls
{
    /// <summary>
    /// Zeigt eine ListBox an. Die Einträge entsprechen den Favoritenpfaden des IORegisters.
    /// </summary>
    public class FavListBox : ListBox
    {
        private Font courierNew;
        private readonly StringFormat stringFormat;
        private readonly ToolTip toolTip = new ToolTip();

        private IORegister ioRegister;
        private int lastIndex;
        private bool disposed;

        private const int imgSizeX = 16;
        private const int imgSizeY = 16;
        private const int textOffset = 4;

        public FavListBox()
        {
            this.InitializeComponent();

            this.courierNew = new Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point);

            stringFormat = new StringFormat();
            stringFormat.FormatFlags = StringFormatFlags.NoWrap;
            stringFormat.Trimming = StringTrimming.EllipsisPath;
            stringFormat.Alignment = StringAlignment.Near;
            stringFormat.LineAlignment = StringAlignment.Center;
        }

        /// <summary>
        /// Gibt die von dieser Instanz benutzten, nicht verwalteten Ressourcen frei und 
        /// gibt optional auch die verwalteten Ressourcen frei.
        /// </summary>
        /// <param name="disposing">true, um sowohl verwaltete als auch nicht verwaltete 
        /// Ressourcen freizugeben, false, um nur nicht verwaltete Ressourcen freizugeben.</param>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (!disposed)
                {
                    // The font, tooltip and string format are released only on an explicit dispose;
                    // the flag keeps a second call from touching them again.
                    if (disposing && courierNew != null)
                    {
                        this.courierNew.Dispose();
                        this.courierNew = null;
                    }

                    if (disposing)
                    {
                        this.toolTip.Dispose();
                        this.stringFormat.Dispose();
                    }

                    this.disposed = true;
                }
            }
            finally
            {
                // Runs in finally so the ListBox base is disposed even if releasing the font
                // throws.
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Initialisiert die FavListBox mit dem gleichen IORegister wie der angegebene CyFileType.
        /// </summary>
        /// <param name="fileType">Entspricht dem benutzen FileTyp.</param>
        /// <param name="fileTypeID">ID des FileTyps. Wird nur benötigt wenn  <see cref="CyFileType.Plugin"/> gesetzt wird.</param>
        public void Initialize(CyFileType fileType, int fileTypeID)
        {
            // A negative ID falls back to the lookup by file type, even for Plugin.
            if (fileType == CyFileType.Plugin && fileTypeID >= 0)
            {
                ioRegister = IOManager.IORegistry[fileTypeID];
            }
            else
            {
                ioRegister = IOManager.IORegistry[fileType];
            }

            this.UpdateFavs();
        }

        /// <summary>
        /// Aktualisiert die Items anhand der Favoriten im IORegister.
        /// </summary>
        public void UpdateFavs()
        {
            // Before Initialize there is no register, so the current items are left untouched.
            if (ioRegister == null)
            {
                return;
            }

            this.Items.Clear();

            foreach (PathListItem item in ioRegister.FavPaths)
            {
                this.Items.Add(new FavListBoxItem(item.Path));
            }
        }

       #region overrides

        /// <summary>
        /// The getter always reports the icon height of 16 pixels, whatever was set, so every row
        /// fits one icon exactly.
        /// </summary>
        public override int ItemHeight
        {
            get
            {
                return imgSizeY;
            }
            set
            {
                base.ItemHeight = value;
            }
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            Graphics g = e.Graphics;

            // Drawing can be requested with index -1 on an empty list; such calls draw nothing.
            if (e.Index >= 0 && e.Index < this.Items.Count)
            {
                FavListBoxItem item = this.Items[e.Index] as FavListBoxItem;

                if (item == null)
                {
                    return;
                }

                Brush backBrush;
                if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
                {
                    // Selected rows get a vertical gradient instead of the system highlight
                    // colour.
                    backBrush = new System.Drawing.Drawing2D.LinearGradientBrush(e.Bounds
                        , Color.FromArgb(217, 226, 234)
                        , Color.FromArgb(184, 200, 216)
                        , System.Drawing.Drawing2D.LinearGradientMode.Vertical);
                }
                else
                {
                    backBrush = new SolidBrush(Color.White);
                }

                // Hintergrund zeichnen
                g.FillRectangle(backBrush, e.Bounds);

                // Image
                g.DrawImage(item.ItemImage, 0, e.Bounds.Top);

                // Inhalt
                int space = imgSizeX + textOffset;
                // The text starts 20 pixels in (16 for the icon plus 4 of gap); long paths are
                // shortened in the middle by EllipsisPath rather than wrapped.
                Rectangle textRect = new Rectangle(e.Bounds.X + space
                    , e.Bounds.Y
                    , e.Bounds.Width - space
                    , e.Bounds.Height);

                g.DrawString(item.ItemPath, this.courierNew, Brushes.Black, textRect, stringFormat);

                // .NET Resourcen freigeben.
                backBrush.Dispose();
            }
        }

        #endregion

        #region MouseMove

        /// <summary>
        /// Each time the mouse moves over the list we check if we moved over a different index
        /// than before and if so we process the mouse move.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            // The position is read from the cursor rather than from the event arguments.
            Point point = this.PointToClient(Cursor.Position);

            int index = this.IndexFromPoint(point);

            // The tooltip is only reset when the row under the cursor changes, so it does not
            // flicker on every move.
            if (index == this.lastIndex)
            {
                return;
            }
            else
            {
                this.lastIndex = index;
            }

            // Aktiven Index bestimmen
            if (index >= 0 && index < this.Items.Count)
            {
                FavListBoxItem item = this.Items[index] as FavListBoxItem;

                if (item == null)
                {
                    return;
                }

                this.toolTip.SetToolTip(this, item.ItemPath);
            }
            else
            {
                // Empty space below the last row gives index -1 and clears the tooltip.
                this.toolTip.SetToolTip(this, null);
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);

            // lastIndex is kept, so re-entering over the same row does not restore the tooltip
            // until another row is hovered.
            this.toolTip.SetToolTip(this, null);
        }

        #endregion

        #region Event-Handlers

        private void FavListBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete && this.SelectedItem != null)
            {
                FavListBoxItem selFavItem = this.SelectedItem as FavListBoxItem;

                if (selFavItem == null || ioRegister == null)
                {
                    return;
                }

                // The row is removed from the list only if the register actually dropped the path,
                // keeping both in step.
                if (ioRegister.FavPaths.RemovePath(selFavItem.ItemPath))
                {
                    this.Items.RemoveAt(this.SelectedIndex);
                }
            }
        }

        #endregion

        #region Designergenerierter Code
        /// <summary>
        /// Owner drawing is required for OnDrawItem to be called at all.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // FavListBox
            // 
            this.DrawMode = DrawMode.OwnerDrawFixed;
            this.KeyDown += this.FavListBox_KeyDown;
           
            this.ResumeLayout(false);
        }
        #endregion
    }
}
