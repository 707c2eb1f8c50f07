/*
 * Provides two drawing tools and a property page for adding terrain height elements. The polygon
 * tool collects a spline and the point tool takes one clicked point. On completion, each copies
 * the input into its properties object, shows a `TerrainFormHeightLine` or
 * `TerrainFormHeightPoint` dialog and, on OK, inserts the element into the environment terrain's
 * foil. Each tool keeps its properties object across insertions, taken from
 * `Application.BaseProps` or else built from defaults. The page moves a point's x, y and z between
 * such a properties object and three numeric editors.
 */
using System;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Tools;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Controls;
using Brivelin.PrilaZo.Collections;
using Brivelin.CyAEC;
using Brivelin.CyAEC.Tools;
using Brivelin.CyAEC.Model;
using Brivelin.CyAEC.Elements.Terrain;
using Brivelin.CyCore.Cursors;
using Cursor = Brivelin.CyCore.Cursors.Cursor;
using Application = Brivelin.CyCore.Application;

namespace Brivelin.Plugins.Terrain
{
#region Tools

#region TerrainFormHeightLine
/// <summary>
/// Spline-mode polygon tool that turns each finished line into one terrain height-line element and
/// then stays ready for the next line.
/// </summary>
public class TerrainFormHeightLineToolPolygon : ToolPolygon
{
	#region Private Members
	// The properties used for the objects to be inserted.
	private TerrainFormHeightLineProperties	_props = null;
	#endregion

	#region Constructor and Destructor
	public
	TerrainFormHeightLineToolPolygon( Document doc, BFoil foil, 
									  string undoText, Cursor cursor, 
									  ExclusiveMode exclusiveMode ) :
	base( doc, foil, undoText, cursor, exclusiveMode, 
		  ToolPolygon.PolyType.Spline )
	{
		// A caller-supplied cursor is kept, and only a null one is replaced by the spline cursor.
		if( cursor == null )
		{
			this.cursor = new CursorCatmullRoomSpline(this);
		}

		// Create local default values, if not set accordingly already
		_props = (TerrainFormHeightLineProperties)Application.BaseProps.
				 FindBaseProperties(typeof(TerrainFormHeightLine), 0);
		// When no registered properties exist, the tool builds its own with an empty point list
		// and fills it through `ReadDefaults`, so `_props` is never null after construction.
		if( _props == null )
		{
			_props					= new	TerrainFormHeightLineProperties(
											new Vector3List() );
			_props.ReadDefaults( new CyDialogDefaultsEventArgs(_props, false) );
		}
	}
	#endregion

	#region Private Methods
	/// <summary>
	/// Builds and optionally inserts one element from the current polygon, with undo text taken
	/// from the "strInsertHill" resource.
	/// </summary>
	private void
	OnCommit()
	{
		// Duplicates are removed before the copy, so the element receives the cleaned point list.
		Poly.RemoveDuplicates();

		_props.Points.AddRange( Poly.Points );

		TerrainFormHeightLine tfhl = new TerrainFormHeightLine(document, _props);
		if( tfhl.ShowDialog() == DialogResult.OK )
		{
			BEnvironment env = AECManager.GetEnvironment(document);

			document.Insert(tfhl, env.Terrain.TerrainObject.Foil, 
							ResourceHelper.GetString("strInsertHill"));
		}
		// The drawn line and the shared properties object, which is reused for the next line,
		// are cleared whether the dialog was confirmed or not; otherwise the next hill would also
		// hold this line's points.
		Poly.Points.Clear();
		_props.Points.Clear();
	}
	#endregion

	#region Event Handlers
	/// <summary>
	/// Aborting returns the base result untouched and inserts nothing. A normal finish commits and
	/// returns `TransferToNext` whatever the base returned.
	/// </summary>
	public override Result	Finish(bool aborted)
	{
		Result res = base.Finish( aborted );
		if( aborted == false )
		{
			this.OnCommit();
			return Result.TransferToNext;
		}
		return res;
	}
	/// <summary>
	/// A click commits only when the base tool reports the polygon `Complete`, and intermediate
	/// points pass through unchanged.
	/// </summary>
	protected override Result TransferPoint( Vector3 point )
	{
		Result res = base.TransferPoint( point );
		if( res == Result.Complete )
		{
			this.OnCommit();
			return Result.TransferToNext;
		}
		return res;
	}
	/// <summary>
	/// Keyboard completion follows the same rule as a click, so either input path ends in one
	/// `OnCommit`.
	/// </summary>
	public override Result	OnKeyDown(object sender, KeyEventArgs e, 
									  IViewMapGeo viewMap)
	{
		Result res = base.OnKeyDown (sender, e, viewMap);
		if( res == Result.Complete )
		{
			this.OnCommit();
			return Result.TransferToNext;
		}
		return res;
	}
	#endregion

	#region Public Methods and Properties
	/// <summary>
	/// Returns a new list on each call that holds the tool's own `_props` instance, so edits made
	/// through it shape the next inserted line.
	/// </summary>
	public override BasePropertiesCollList	Properties
	{
		get
		{
			BasePropertiesCollList Result = new BasePropertiesCollList();

			Result.Add( _props );

			return Result;
		}
	}
	#endregion
}
#endregion

#region TerrainFormHeightPoint
public class TerrainFormHeightPointToolPoint : ToolOnePoint
{
	#region Private variables
	// The properties used for the objects to be inserted.
	private TerrainFormHeightPointProperties _props = null;
	#endregion

	#region Constructor and Destructor
	public	TerrainFormHeightPointToolPoint(Document doc, BFoil foil, 
											string undoText, Cursor cursor,
											ExclusiveMode exclusiveMode ) :
	base( doc, foil, undoText, cursor, exclusiveMode )
	{
		// Create local default values, if not set accordingly already
		_props = (TerrainFormHeightPointProperties)Application.BaseProps.
				 FindBaseProperties(typeof(TerrainFormHeightPoint), 0);
		if( _props == null )
		{
			_props = new TerrainFormHeightPointProperties(new Vector3());
			_props.ReadDefaults( new CyDialogDefaultsEventArgs(_props, false) );
		}
	}
	#endregion

	#region Event Handlers
	/// <summary>
	/// Only x and y come from the click, and z keeps the properties' current height. For example, a
	/// click at (12, 5, 0) with a stored z of 3 opens the dialog with (12, 5, 3). Afterwards x and
	/// y go back to 0 while z is kept for the next point.
	/// </summary>
	protected override Result TransferPoint(Vector3 point)
	{
		Result res = base.TransferPoint (point);
		if( res == Result.Complete )
		{
			_props.Point.x = point.x;
			_props.Point.y = point.y;

			TerrainFormHeightPoint tfhp = 
				new TerrainFormHeightPoint(document, _props);
			if( tfhp.ShowDialog() == DialogResult.OK )
			{
				BEnvironment env = AECManager.GetEnvironment(document);

				document.Insert( tfhp, env.Terrain.TerrainObject.Foil, 
								 ResourceHelper.GetString("strInsertHill"));
			}

			_props.Point.x = 0.0;
			_props.Point.y = 0.0;
			return Result.TransferToNext;
		}
		return res;
	}
	#endregion

	#region Public Methods And Properties
	public override BasePropertiesCollList Properties
	{
		get
		{
			BasePropertiesCollList Result = new BasePropertiesCollList();

			Result.Add( _props );

			return Result;
		}
	}
	#endregion
}
#endregion

#endregion

#region UI
#region TerrainFormHeightPointPropertiesPage
public class TerrainFormHeightPointPropertiesPage : CyUserDialogPage
{
	#region Windows Form Designer generated code
	private UltraGroupBox grpDimensions;
	private NumericEditor numZ;
	private Label lblZ;
	private NumericEditor numY;
	private Label lblY;
	private NumericEditor numX;
	private Label lblX;
	private System.ComponentModel.IContainer components;
	#endregion

	#region Constructor and Destructor
	public	TerrainFormHeightPointPropertiesPage()
	{
		InitializeComponent();
		// Must run after `InitializeComponent`, because it hooks events on editors that the
		// designer method creates.
		InitializeComponentEx();
	}

	protected override void Dispose(bool disposing)
	{
		if( disposing )
		{
			if(components != null)
				components.Dispose();
		}
		base.Dispose( disposing );
	}
	#endregion

	#region Event Handlers
	protected override void OnInitDialogPage(Object sender, CyInitDialogEventArgs e)
	{
		TerrainFormHeightPointProperties props = 
				this.Data as TerrainFormHeightPointProperties;
		
		base.OnInitDialogPage(sender, e);
	}
	/// <summary>
	/// The `updatingDialogData` flag makes nested calls return `Default`, such as calls that may
	/// arise while the editors' values are being written. False copies properties to editors
	/// (`FromData`), and true copies editors to properties (`ToData`).
	/// </summary>
	protected override UpdateDialogDataResult	UpdateDialogData( bool updateDialogData )
	{
		if( updatingDialogData )
		{
			return UpdateDialogDataResult.Default;
		}
		updatingDialogData = true;
		
		TerrainFormHeightPointProperties	props = 
				this.Data as TerrainFormHeightPointProperties;

		// The flag is cleared before this early return, or every later call would be treated as
		// nested and ignored.
		if( props == null)
		{
			updatingDialogData = false;
			return UpdateDialogDataResult.Cancel;
		}

		UpdateDialogDataResult res;
		if( !updateDialogData )
		{
			// Transfer Object Data to Dialog
			this.numX.Value = props.Point.x;
			this.numY.Value = props.Point.y;
			this.numZ.Value = props.Point.z;
			
			res = UpdateDialogDataResult.FromData;
		}
		else
		{
			// Transfer Dialog Data to Object
			props.Point.x = this.numX.Value;
			props.Point.y = this.numY.Value;
			props.Point.z = this.numZ.Value;
			
			res = UpdateDialogDataResult.ToData;
		}
		this.UpdateVisual();

		updatingDialogData = false;
		return res;
	}
	#endregion

	#region Private Methods
	/// <summary>
	/// Empty hook called after each transfer in either direction.
	/// </summary>
	private void
	UpdateVisual()
	{
	}

	#endregion

	#region Component Designer generated code
	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponentEx()
	{
		// Hook GUI controls with event handlers
		this.numZ.ValueChanged += new EventHandler( this.OnVisualParamChanged );
		// All three editors share one change handler, so an edit to any coordinate is reported the
		// same way.
		this.numY.ValueChanged += new EventHandler( this.OnVisualParamChanged );
		this.numX.ValueChanged += new EventHandler( this.OnVisualParamChanged );
	}
	/// <summary>
	/// Layout comes from resources. The ranges are set in code: numX runs from -1000 to 1000, while
	/// numY and numZ only get a minimum of -100 and a start value of 1. numZ is read under the
	/// "numHeight" resource keys.
	/// </summary>
	private void InitializeComponent()
	{
		System.Resources.ResourceManager resources = 
				new System.Resources.ResourceManager(typeof(TerrainFormHeightPointPropertiesPage));
		this.grpDimensions = new Infragistics.Win.Misc.UltraGroupBox();
		this.numZ = new Brivelin.CyGUI.Controls.NumericEditor();
		this.lblZ = new System.Windows.Forms.Label();
		this.numY = new Brivelin.CyGUI.Controls.NumericEditor();
		this.lblY = new System.Windows.Forms.Label();
		this.numX = new Brivelin.CyGUI.Controls.NumericEditor();
		this.lblX = new System.Windows.Forms.Label();
		((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).BeginInit();
		this.grpDimensions.SuspendLayout();
		((System.ComponentModel.ISupportInitialize)(this.numZ)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this.numY)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this.numX)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
		this.SuspendLayout();
		// 
		// grpDimensions
		// 
		this.grpDimensions.AccessibleDescription = resources.GetString("grpDimensions.AccessibleDescription");
		this.grpDimensions.AccessibleName = resources.GetString("grpDimensions.AccessibleName");
		this.grpDimensions.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("grpDimensions.Anchor")));
		this.grpDimensions.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("grpDimensions.BackgroundImage")));
		this.grpDimensions.Controls.Add(this.numX);
		this.grpDimensions.Controls.Add(this.lblX);
		this.grpDimensions.Controls.Add(this.numY);
		this.grpDimensions.Controls.Add(this.lblY);
		this.grpDimensions.Controls.Add(this.numZ);
		this.grpDimensions.Controls.Add(this.lblZ);
		this.grpDimensions.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("grpDimensions.Dock")));
		this.grpDimensions.Enabled = ((bool)(resources.GetObject("grpDimensions.Enabled")));
		this.grpDimensions.Font = ((System.Drawing.Font)(resources.GetObject("grpDimensions.Font")));
		this.grpDimensions.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("grpDimensions.ImeMode")));
		this.grpDimensions.Location = ((System.Drawing.Point)(resources.GetObject("grpDimensions.Location")));
		this.grpDimensions.Name = "grpDimensions";
		this.grpDimensions.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("grpDimensions.RightToLeft")));
		this.grpDimensions.Size = ((System.Drawing.Size)(resources.GetObject("grpDimensions.Size")));
		this.grpDimensions.SupportThemes = false;
		this.grpDimensions.TabIndex = ((int)(resources.GetObject("grpDimensions.TabIndex")));
		this.grpDimensions.Text = resources.GetString("grpDimensions.Text");
		this.grpDimensions.Visible = ((bool)(resources.GetObject("grpDimensions.Visible")));
		// 
		// numHeight
		// 
		this.numZ.AccessibleDescription = resources.GetString("numHeight.AccessibleDescription");
		this.numZ.AccessibleName = resources.GetString("numHeight.AccessibleName");
		this.numZ.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numHeight.Anchor")));
		this.numZ.AutoScroll = ((bool)(resources.GetObject("numHeight.AutoScroll")));
		this.numZ.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numHeight.AutoScrollMargin")));
		this.numZ.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numHeight.AutoScrollMinSize")));
		this.numZ.BackColor = System.Drawing.Color.Transparent;
		this.numZ.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numHeight.BackgroundImage")));
		this.numZ.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numHeight.Dock")));
		this.numZ.Enabled = ((bool)(resources.GetObject("numHeight.Enabled")));
		this.numZ.Font = ((System.Drawing.Font)(resources.GetObject("numHeight.Font")));
		this.numZ.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numHeight.ImeMode")));
		this.numZ.Location = ((System.Drawing.Point)(resources.GetObject("numHeight.Location")));
		this.numZ.MinValue = -100;
		this.numZ.Name = "numHeight";
		this.numZ.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numHeight.RightToLeft")));
		this.numZ.Size = ((System.Drawing.Size)(resources.GetObject("numHeight.Size")));
		this.numZ.TabIndex = ((int)(resources.GetObject("numHeight.TabIndex")));
		this.numZ.Value = 1;
		this.numZ.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
		this.numZ.Visible = ((bool)(resources.GetObject("numHeight.Visible")));
		// 
		// lblHeight
		// 
		this.lblZ.AccessibleDescription = resources.GetString("lblHeight.AccessibleDescription");
		this.lblZ.AccessibleName = resources.GetString("lblHeight.AccessibleName");
		this.lblZ.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblHeight.Anchor")));
		this.lblZ.AutoSize = ((bool)(resources.GetObject("lblHeight.AutoSize")));
		this.lblZ.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblHeight.Dock")));
		this.lblZ.Enabled = ((bool)(resources.GetObject("lblHeight.Enabled")));
		this.lblZ.Font = ((System.Drawing.Font)(resources.GetObject("lblHeight.Font")));
		this.lblZ.Image = ((System.Drawing.Image)(resources.GetObject("lblHeight.Image")));
		this.lblZ.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblHeight.ImageAlign")));
		this.lblZ.ImageIndex = ((int)(resources.GetObject("lblHeight.ImageIndex")));
		this.lblZ.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblHeight.ImeMode")));
		this.lblZ.Location = ((System.Drawing.Point)(resources.GetObject("lblHeight.Location")));
		this.lblZ.Name = "lblHeight";
		this.lblZ.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblHeight.RightToLeft")));
		this.lblZ.Size = ((System.Drawing.Size)(resources.GetObject("lblHeight.Size")));
		this.lblZ.TabIndex = ((int)(resources.GetObject("lblHeight.TabIndex")));
		this.lblZ.Text = resources.GetString("lblHeight.Text");
		this.lblZ.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblHeight.TextAlign")));
		this.lblZ.Visible = ((bool)(resources.GetObject("lblHeight.Visible")));
		// 
		// numY
		// 
		this.numY.AccessibleDescription = resources.GetString("numY.AccessibleDescription");
		this.numY.AccessibleName = resources.GetString("numY.AccessibleName");
		this.numY.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numY.Anchor")));
		this.numY.AutoScroll = ((bool)(resources.GetObject("numY.AutoScroll")));
		this.numY.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numY.AutoScrollMargin")));
		this.numY.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numY.AutoScrollMinSize")));
		this.numY.BackColor = System.Drawing.Color.Transparent;
		this.numY.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numY.BackgroundImage")));
		this.numY.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numY.Dock")));
		this.numY.Enabled = ((bool)(resources.GetObject("numY.Enabled")));
		this.numY.Font = ((System.Drawing.Font)(resources.GetObject("numY.Font")));
		this.numY.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numY.ImeMode")));
		this.numY.Location = ((System.Drawing.Point)(resources.GetObject("numY.Location")));
		this.numY.MinValue = -100;
		this.numY.Name = "numY";
		this.numY.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numY.RightToLeft")));
		this.numY.Size = ((System.Drawing.Size)(resources.GetObject("numY.Size")));
		this.numY.TabIndex = ((int)(resources.GetObject("numY.TabIndex")));
		this.numY.Value = 1;
		this.numY.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
		this.numY.Visible = ((bool)(resources.GetObject("numY.Visible")));
		// 
		// lblY
		// 
		this.lblY.AccessibleDescription = resources.GetString("lblY.AccessibleDescription");
		this.lblY.AccessibleName = resources.GetString("lblY.AccessibleName");
		this.lblY.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblY.Anchor")));
		this.lblY.AutoSize = ((bool)(resources.GetObject("lblY.AutoSize")));
		this.lblY.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblY.Dock")));
		this.lblY.Enabled = ((bool)(resources.GetObject("lblY.Enabled")));
		this.lblY.Font = ((System.Drawing.Font)(resources.GetObject("lblY.Font")));
		this.lblY.Image = ((System.Drawing.Image)(resources.GetObject("lblY.Image")));
		this.lblY.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblY.ImageAlign")));
		this.lblY.ImageIndex = ((int)(resources.GetObject("lblY.ImageIndex")));
		this.lblY.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblY.ImeMode")));
		this.lblY.Location = ((System.Drawing.Point)(resources.GetObject("lblY.Location")));
		this.lblY.Name = "lblY";
		this.lblY.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblY.RightToLeft")));
		this.lblY.Size = ((System.Drawing.Size)(resources.GetObject("lblY.Size")));
		this.lblY.TabIndex = ((int)(resources.GetObject("lblY.TabIndex")));
		this.lblY.Text = resources.GetString("lblY.Text");
		this.lblY.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblY.TextAlign")));
		this.lblY.Visible = ((bool)(resources.GetObject("lblY.Visible")));
		// 
		// numX
		// 
		this.numX.AccessibleDescription = resources.GetString("numX.AccessibleDescription");
		this.numX.AccessibleName = resources.GetString("numX.AccessibleName");
		this.numX.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numX.Anchor")));
		this.numX.AutoScroll = ((bool)(resources.GetObject("numX.AutoScroll")));
		this.numX.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numX.AutoScrollMargin")));
		this.numX.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numX.AutoScrollMinSize")));
		this.numX.BackColor = System.Drawing.Color.Transparent;
		this.numX.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numX.BackgroundImage")));
		this.numX.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numX.Dock")));
		this.numX.Enabled = ((bool)(resources.GetObject("numX.Enabled")));
		this.numX.Font = ((System.Drawing.Font)(resources.GetObject("numX.Font")));
		this.numX.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numX.ImeMode")));
		this.numX.Location = ((System.Drawing.Point)(resources.GetObject("numX.Location")));
		this.numX.MaxValue = 1000;
		this.numX.MinValue = -1000;
		this.numX.Name = "numX";
		this.numX.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numX.RightToLeft")));
		this.numX.Size = ((System.Drawing.Size)(resources.GetObject("numX.Size")));
		this.numX.TabIndex = ((int)(resources.GetObject("numX.TabIndex")));
		this.numX.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
		this.numX.Visible = ((bool)(resources.GetObject("numX.Visible")));
		// 
		// lblX
		// 
		this.lblX.AccessibleDescription = resources.GetString("lblX.AccessibleDescription");
		this.lblX.AccessibleName = resources.GetString("lblX.AccessibleName");
		this.lblX.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblX.Anchor")));
		this.lblX.AutoSize = ((bool)(resources.GetObject("lblX.AutoSize")));
		this.lblX.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblX.Dock")));
		this.lblX.Enabled = ((bool)(resources.GetObject("lblX.Enabled")));
		this.lblX.Font = ((System.Drawing.Font)(resources.GetObject("lblX.Font")));
		this.lblX.Image = ((System.Drawing.Image)(resources.GetObject("lblX.Image")));
		this.lblX.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblX.ImageAlign")));
		this.lblX.ImageIndex = ((int)(resources.GetObject("lblX.ImageIndex")));
		this.lblX.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblX.ImeMode")));
		this.lblX.Location = ((System.Drawing.Point)(resources.GetObject("lblX.Location")));
		this.lblX.Name = "lblX";
		this.lblX.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblX.RightToLeft")));
		this.lblX.Size = ((System.Drawing.Size)(resources.GetObject("lblX.Size")));
		this.lblX.TabIndex = ((int)(resources.GetObject("lblX.TabIndex")));
		this.lblX.Text = resources.GetString("lblX.Text");
		this.lblX.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblX.TextAlign")));
		this.lblX.Visible = ((bool)(resources.GetObject("lblX.Visible")));
		// 
		// TerrainFormHeightPointPropertiesPage
		// 
		this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
		this.AccessibleName = resources.GetString("$this.AccessibleName");
		this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
		this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
		this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
		this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
		this.Controls.Add(this.grpDimensions);
		this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
		this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
		this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
		this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
		this.Name = "TerrainFormHeightPointPropertiesPage";
		this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
		this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
		this.Text = resources.GetString("$this.Text");
		((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).EndInit();
		this.grpDimensions.ResumeLayout(false);
		((System.ComponentModel.ISupportInitialize)(this.numZ)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this.numY)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this.numX)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this)).EndInit();
		this.ResumeLayout(false);

	}
	#endregion
}
#endregion
#endregion UI
}
