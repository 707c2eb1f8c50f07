/*
 * Shows every tool of the MDI parent's toolbar manager as one grid row with its small image,
 * caption, the toolbar setting it was found in, and its large image. The Load handler wired in
 * InitializeComponent calls FillGrid, which writes rows straight into the read-only data source
 * bound to the grid. Exceptions are caught, and only their stack trace is logged.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinToolbars;
using Brivelin.CyCore;
using Brivelin.CyCore.Settings;
using Brivelin.PrilaZo;

namespace Brivelin.PlugIns.Diagnostics
{
    public class ToolShowTest : System.Windows.Forms.Form
    {
        private IContainer components;
        private UltraGrid _ugToolDisplay;
        private UltraDataSource _udsItems;
        public ToolShowTest()
        {
            InitializeComponent();
        }

        private void OnLoad(Object sender, EventArgs e)
        {
            try
            {
                FillGrid();
            }
            catch ( Exception ex )
            {
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }

        }

        private void FillGrid()
        {
            try
            {
                eToolBarSetting eCurrentToolbar = eToolBarSetting.TORVOLIOFeatures;
                UltraToolbarsManager manager = Brivelin.CyCore.Application.MDIParent.MDIToolBarManager;

                foreach ( ToolBase tool in manager.Tools )
                {
                    // Reset for each tool because the lookup takes it by ref. A tool not found in
                    // any toolbar then shows TORVOLIOFeatures rather than the previous tool's toolbar.
                    eCurrentToolbar = eToolBarSetting.TORVOLIOFeatures;
                    Brivelin.CyCore.Application.MDIParent.FindToolInToolbarSettingMan( tool, ref eCurrentToolbar );
                    Infragistics.Win.UltraWinDataSource.UltraDataRow udrvRow = _udsItems.Rows.Add();
                    object oValue = tool.SharedProps.AppearancesSmall.Appearance.Image;
                    // The appearance image is either an index into the manager's small image list
                    // or a Bitmap; any other value leaves the cell empty.
                    if ( oValue is int instanceIndex )
                    {
                        Image image = manager.ImageListSmall.Images[instanceIndex];
                        udrvRow.SetCellValue( 0, image );
                    }
                    else if ( oValue is Bitmap instanceImage )
                    {
                        udrvRow.SetCellValue( 0, instanceImage );
                    }

                    // Large appearances are read with null-conditional access, so a tool without
                    // one just gets no large image.
                    oValue = tool.SharedProps.AppearancesLarge?.Appearance?.Image;
                    if ( oValue != null )
                    {
                        if ( oValue is int )
                        {
                            Image image = manager.ImageListLarge.Images[( int ) oValue];
                            udrvRow.SetCellValue( 3, image );
                        }
                        else if ( oValue is Bitmap )
                        {
                            udrvRow.SetCellValue( 3, oValue );
                        }
                    }
                    // The customizer caption wins, and Caption is the fallback when it is null or
                    // empty.
                    string sCaption = tool.SharedProps.CustomizerCaption;
                    if ( string.IsNullOrEmpty( sCaption ) )
                    {
                        sCaption = tool.SharedProps.Caption;
                    }

                    udrvRow.SetCellValue( 1, sCaption );

                    // Cell indices follow the data source columns: 0 image, 1 name, 2 toolbar
                    // name, 3 large image.
                    udrvRow.SetCellValue( 2, eCurrentToolbar.ToString() );
                }
            }
            catch ( Exception ex )
            {
                // An exception here ends the loop, so tools after the failing one get no row,
                // while rows already added stay in the grid.
                Logging.Log( this, ex.StackTrace, LoggingType.Error );
            }
        }
        /// <summary>
        /// The components container owns the data source; the grid is disposed by the base class as
        /// a child control.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if ( disposing && ( components != null ) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// Grid columns bind to data source columns by key. The grid shows the large image second
        /// (visible positions Image 0, Image1 1, Name 2, ToolbarName 3) and hides any other columns
        /// via NewColumnLoadStyle.Hide.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            UltraGridBand ugbColumns = new UltraGridBand( "Columns", -1 );
            UltraGridColumn ugcImage = new UltraGridColumn( "Image" );
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            UltraGridColumn ugcName = new UltraGridColumn( "Name", -1, null, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, false );
            UltraGridColumn ugcToolbarName = new UltraGridColumn( "ToolbarName" );
            UltraGridColumn ugcImage1 = new UltraGridColumn( "Image1", 0 );
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udcImage = new Infragistics.Win.UltraWinDataSource.UltraDataColumn( "Image" );
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udcName = new Infragistics.Win.UltraWinDataSource.UltraDataColumn( "Name" );
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udcToolbarName = new Infragistics.Win.UltraWinDataSource.UltraDataColumn( "ToolbarName" );
            Infragistics.Win.UltraWinDataSource.UltraDataColumn udcImage1 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn( "Image1" );
            this._ugToolDisplay = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this._udsItems = new Infragistics.Win.UltraWinDataSource.UltraDataSource( this.components );
            ( ( System.ComponentModel.ISupportInitialize ) ( this._ugToolDisplay ) ).BeginInit();
            ( ( System.ComponentModel.ISupportInitialize ) ( this._udsItems ) ).BeginInit();
            this.SuspendLayout();
            // 
            // _ugToolDisplay
            // 
            this._ugToolDisplay.DataSource = this._udsItems;
            ugcImage.Header.TextOrientation = new Infragistics.Win.TextOrientationInfo( 0, Infragistics.Win.TextFlowDirection.Horizontal );
            ugcImage.Header.VisiblePosition = 0;
            appearance1.TextHAlignAsString = "Center";
            ugcImage.MergedCellAppearance = appearance1;
            ugcImage.Width = 52;
            ugcName.Header.VisiblePosition = 2;
            ugcName.Width = 187;
            ugcToolbarName.Header.VisiblePosition = 3;
            ugcToolbarName.Width = 187;
            ugcImage1.DataType = typeof( System.Drawing.Bitmap );
            ugcImage1.Header.VisiblePosition = 1;
            ugcImage1.Width = 52;
            ugbColumns.Columns.AddRange( new object[] {
            ugcImage,
            ugcName,
            ugcToolbarName,
            ugcImage1} );
            ugbColumns.MaxRows = 1000;
            this._ugToolDisplay.DisplayLayout.BandsSerializer.Add( ugbColumns );
            this._ugToolDisplay.DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.DottedBorders;
            this._ugToolDisplay.DisplayLayout.MaxColScrollRegions = 1;
            this._ugToolDisplay.DisplayLayout.MaxRowScrollRegions = 1;
            this._ugToolDisplay.DisplayLayout.NewBandLoadStyle = Infragistics.Win.UltraWinGrid.NewBandLoadStyle.Hide;
            this._ugToolDisplay.DisplayLayout.NewColumnLoadStyle = Infragistics.Win.UltraWinGrid.NewColumnLoadStyle.Hide;
            this._ugToolDisplay.DisplayLayout.Override.FixedRowIndicator = Infragistics.Win.UltraWinGrid.FixedRowIndicator.Button;
            this._ugToolDisplay.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle;
            this._ugToolDisplay.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            this._ugToolDisplay.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this._ugToolDisplay.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this._ugToolDisplay.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this._ugToolDisplay.Dock = System.Windows.Forms.DockStyle.Fill;
            this._ugToolDisplay.Font = new System.Drawing.Font( "Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ( ( byte ) ( 0 ) ) );
            this._ugToolDisplay.Location = new System.Drawing.Point( 0, 0 );
            this._ugToolDisplay.Margin = new System.Windows.Forms.Padding( 4, 5, 4, 5 );
            this._ugToolDisplay.Name = "_ugToolDisplay";
            this._ugToolDisplay.Size = new System.Drawing.Size( 642, 525 );
            this._ugToolDisplay.TabIndex = 0;
            this._ugToolDisplay.UseAppStyling = false;
            // 
            // _udsItems
            // 
            this._udsItems.AllowDelete = false;
            this._udsItems.Band.AllowAdd = Infragistics.Win.DefaultableBoolean.False;
            udcImage.DataType = typeof( System.Drawing.Bitmap );
            udcImage.ReadOnly = Infragistics.Win.DefaultableBoolean.True;
            udcName.ReadOnly = Infragistics.Win.DefaultableBoolean.True;
            udcToolbarName.ReadOnly = Infragistics.Win.DefaultableBoolean.True;
            udcImage1.DataType = typeof( System.Drawing.Bitmap );
            udcImage1.ReadOnly = Infragistics.Win.DefaultableBoolean.True;
            this._udsItems.Band.Columns.AddRange( new object[] {
            udcImage,
            udcName,
            udcToolbarName,
            udcImage1} );
            this._udsItems.ReadOnly = true;
            // 
            // ToolShowTest
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF( 9F, 20F );
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size( 642, 525 );
            this.Controls.Add( this._ugToolDisplay );
            this.Margin = new System.Windows.Forms.Padding( 4, 5, 4, 5 );
            this.Name = "ToolShowTest";
            this.Text = "Windows Registering and Window Settings";
            this.Load += new System.EventHandler( this.OnLoad );
            ( ( System.ComponentModel.ISupportInitialize ) ( this._ugToolDisplay ) ).EndInit();
            ( ( System.ComponentModel.ISupportInitialize ) ( this._udsItems ) ).EndInit();
            this.ResumeLayout( false );

        }
    }
}
