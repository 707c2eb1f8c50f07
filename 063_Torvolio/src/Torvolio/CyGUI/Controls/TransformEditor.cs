/*
 * Lets the user edit a Transform3D through nine numeric fields for translation, rotation and
 * scale. Assigning Transformation splits the matrix into parts and loads the fields while mSetMode
 * is on, so those loads are not written back. After that, every committed field change rebuilds
 * the transform and raises TransformationChanged. Edits still in progress only set mIsDirty, and
 * OnDropDownContainerClosing applies them when the popup closes.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyGUI.Controls
{
	//=============================================================================
	//
	//  Class : TransformEditor
	//
	//-----------------------------------------------------------------------------
	/// <summary>TransformEditor</summary>
	[ToolboxItem( true )]
	public class TransformEditor : UserControl, IDropDownControl
	{
		//===================================================
		#region Members

		private Transform3D		api = null;

		private GroupBox		grpTranslation;
		private Label			lblMoveX;
		private Label			lblMoveY;
		private NumericEditor	numMoveY;
		private NumericEditor	numMoveX;
		private NumericEditor	numMoveZ;
		private Label			lblMoveZ;
		private GroupBox		grpRotation;
		private Label			lblRotateZ;
		private NumericEditor	numRotateZ;
		private Label			lblRotateY;
		private Label			lblRotateX;
		private NumericEditor	numRotateY;
		private NumericEditor	numRotateX;
		private GroupBox		grpScale;
		private Label			lblScaleZ;
		private NumericEditor	numScaleZ;
		private Label			lblScaleY;
		private Label			lblScaleX;
		private NumericEditor	numScaleY;
		private NumericEditor	numScaleX;

		private bool			mSetMode	= false;                        // if true ignore value changed events
		/// <summary>
		/// Set by any field's ValueChanging and cleared by ApplyTransformation, so a true value
		/// means the fields hold an edit not yet written to api.
		/// </summary>
		private bool			mIsDirty	= false;



		//---------------------------------------------
		//
		//  Draw border
		//
		public event EventHandler	TransformationChanged;
		/// <summary>
		/// Style of the frame OnPaint draws around the whole control.
		/// </summary>
		private const Border3DStyle		borderStyle			= Border3DStyle.Etched;

		#endregion Members


		//===================================================
		#region Public Methods


		//---------------------------------------------
		//
		//  Constructor
		//
		public TransformEditor()
		{
			InitializeComponent();
		}


		//---------------------------------------------
		//
		//  OnPaint
		//
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint( e );
			// The rectangle spans the full control size, so the border sits on the outer edge.
			Rectangle	rect = new Rectangle( 0, 0, this.Size.Width, this.Size.Height );
			ControlPaint.DrawBorder3D( e.Graphics, rect, borderStyle );
		}


		//---------------------------------------------
		//
		// OnDropDownContainerClosing
		//
		public void OnDropDownContainerClosing( ToolStripDropDownClosingEventArgs e )
		{
			// Nothing is written when no transform is attached or while the fields are being
			// loaded from one.
			if ( api == null || mSetMode ) return;
	
			if ( mIsDirty )
				ApplyTransformation();
		}


		//---------------------------------------------
		//
		//  Transformation
		//
		[Browsable( false )]
		public Transform3D Transformation
		{
			get { return api; }
			set
			{
				// api is stored before the null check, so assigning null detaches the editor,
				// while the fields keep their last values.
				api = value;
				if ( value == null ) return;
				mSetMode = true;

				Vector3		scale		= new Vector3();
				Vector3		translate	= new Vector3();
				Vector3		rotate		= new Vector3();
				Vector3		shear		= new Vector3();
				// The shear part is computed here but not shown or used, since ApplyTransformation
				// rebuilds from the fields alone.
				Matrix4.Decompose( api.Matrix, scale, translate, rotate, shear );

				numMoveX.Value = translate.x;
				numMoveY.Value = translate.y;
				numMoveZ.Value = translate.z;

				numRotateX.Value = rotate.x;
				numRotateY.Value = rotate.y;
				numRotateZ.Value = rotate.z;

				numScaleX.Value = scale.x;
				numScaleY.Value = scale.y;
				numScaleZ.Value = scale.z;

				mSetMode = false;
			}
		}

		#endregion Public Methods


		//===================================================
		#region Private Methods


		//---------------------------------------------
		//
		//  numValueChanging
		//
		private void numValueChanging( object sender, EventArgs e )
		{
			// This only marks a pending change; writing happens on ValueChanged or when the popup
			// closes.
			mIsDirty = true;
		}


		//---------------------------------------------
		//
		//  numValueChanged
		//
		private void numValueChanged( object sender, EventArgs e )
		{
			// This guard stops the loads done by the Transformation setter from rebuilding the
			// transform they were read from.
			if ( api == null || mSetMode ) return;
			ApplyTransformation();
		}


		//---------------------------------------------
		//
		//  ApplyTransformation
		//
		private void ApplyTransformation()
		{
			// The transform is reset and rebuilt from the nine field values in the fixed order
			// scale, rotate, move, so any earlier matrix content not covered by these fields is
			// lost.
			api.Reset();
			api.Scale( numScaleX.Value, numScaleY.Value, numScaleZ.Value );
			api.Rotate( numRotateX.Value, numRotateY.Value, numRotateZ.Value );
			api.Move( numMoveX.Value, numMoveY.Value, numMoveZ.Value );

			// Raised with this control as sender and null event data.
			if ( TransformationChanged != null )
				TransformationChanged( this, null );

			mIsDirty = false;
		}


		//---------------------------------------------
		//
		//  InitializeComponent
		//
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TransformEditor));
			this.grpTranslation = new System.Windows.Forms.GroupBox();
			this.lblMoveZ = new System.Windows.Forms.Label();
			this.numMoveZ = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblMoveY = new System.Windows.Forms.Label();
			this.lblMoveX = new System.Windows.Forms.Label();
			this.numMoveY = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numMoveX = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpRotation = new System.Windows.Forms.GroupBox();
			this.lblRotateZ = new System.Windows.Forms.Label();
			this.numRotateZ = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblRotateY = new System.Windows.Forms.Label();
			this.lblRotateX = new System.Windows.Forms.Label();
			this.numRotateY = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numRotateX = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpScale = new System.Windows.Forms.GroupBox();
			this.lblScaleZ = new System.Windows.Forms.Label();
			this.numScaleZ = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblScaleY = new System.Windows.Forms.Label();
			this.lblScaleX = new System.Windows.Forms.Label();
			this.numScaleY = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numScaleX = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpTranslation.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numMoveZ)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numMoveY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numMoveX)).BeginInit();
			this.grpRotation.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numRotateZ)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numRotateY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numRotateX)).BeginInit();
			this.grpScale.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numScaleZ)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numScaleY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numScaleX)).BeginInit();
			this.SuspendLayout();
			// 
			// grpTranslation
			// 
			this.grpTranslation.Controls.Add(this.lblMoveZ);
			this.grpTranslation.Controls.Add(this.numMoveZ);
			this.grpTranslation.Controls.Add(this.lblMoveY);
			this.grpTranslation.Controls.Add(this.lblMoveX);
			this.grpTranslation.Controls.Add(this.numMoveY);
			this.grpTranslation.Controls.Add(this.numMoveX);
			resources.ApplyResources(this.grpTranslation, "grpTranslation");
			this.grpTranslation.Name = "grpTranslation";
			this.grpTranslation.TabStop = false;
			// 
			// lblMoveZ
			// 
			resources.ApplyResources(this.lblMoveZ, "lblMoveZ");
			this.lblMoveZ.Name = "lblMoveZ";
			// 
			// numMoveZ
			// 
			this.numMoveZ.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numMoveZ, "numMoveZ");
			this.numMoveZ.MaxValue = 10000D;
			this.numMoveZ.MinValue = -10000D;
			this.numMoveZ.Name = "numMoveZ";
			this.numMoveZ.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numMoveZ.ValueChanging += new System.EventHandler(this.numValueChanging);
			this.numMoveZ.ValueChanged += new System.EventHandler(this.numValueChanged);
			// 
			// lblMoveY
			// 
			resources.ApplyResources(this.lblMoveY, "lblMoveY");
			this.lblMoveY.Name = "lblMoveY";
			// 
			// lblMoveX
			// 
			resources.ApplyResources(this.lblMoveX, "lblMoveX");
			this.lblMoveX.Name = "lblMoveX";
			// 
			// numMoveY
			// 
			this.numMoveY.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numMoveY, "numMoveY");
			this.numMoveY.MaxValue = 10000D;
			this.numMoveY.MinValue = -10000D;
			this.numMoveY.Name = "numMoveY";
			this.numMoveY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numMoveY.ValueChanging += new System.EventHandler(this.numValueChanging);
			this.numMoveY.ValueChanged += new System.EventHandler(this.numValueChanged);
			// 
			// numMoveX
			// 
			this.numMoveX.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numMoveX, "numMoveX");
			this.numMoveX.MaxValue = 10000D;
			this.numMoveX.MinValue = -10000D;
			this.numMoveX.Name = "numMoveX";
			this.numMoveX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numMoveX.ValueChanging += new System.EventHandler(this.numValueChanging);
			this.numMoveX.ValueChanged += new System.EventHandler(this.numValueChanged);
			// 
			// grpRotation
			// 
			this.grpRotation.Controls.Add(this.lblRotateZ);
			this.grpRotation.Controls.Add(this.numRotateZ);
			this.grpRotation.Controls.Add(this.lblRotateY);
			this.grpRotation.Controls.Add(this.lblRotateX);
			this.grpRotation.Controls.Add(this.numRotateY);
			this.grpRotation.Controls.Add(this.numRotateX);
			resources.ApplyResources(this.grpRotation, "grpRotation");
			this.grpRotation.Name = "grpRotation";
			this.grpRotation.TabStop = false;
			// 
			// lblRotateZ
			// 
			resources.ApplyResources(this.lblRotateZ, "lblRotateZ");
			this.lblRotateZ.Name = "lblRotateZ";
			// 
			// numRotateZ
			// 
			this.numRotateZ.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numRotateZ, "numRotateZ");
			this.numRotateZ.MaxValue = 6.2831853071795862D;
			this.numRotateZ.MinValue = -6.2831853071795862D;
			this.numRotateZ.Name = "numRotateZ";
			this.numRotateZ.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Angle;
			this.numRotateZ.ValueChanging += new System.EventHandler(this.numValueChanging);
			this.numRotateZ.ValueChanged += new System.EventHandler(this.numValueChanged);
			// 
			// lblRotateY
			// 
			resources.ApplyResources(this.lblRotateY, "lblRotateY");
			this.lblRotateY.Name = "lblRotateY";
			// 
			// lblRotateX
			// 
			resources.ApplyResources(this.lblRotateX, "lblRotateX");
			this.lblRotateX.Name = "lblRotateX";
			// 
			// numRotateY
			// 
			this.numRotateY.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numRotateY, "numRotateY");
			this.numRotateY.MaxValue = 6.2831853071795862D;
			this.numRotateY.MinValue = -6.2831853071795862D;
			this.numRotateY.Name = "numRotateY";
			this.numRotateY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Angle;
			this.numRotateY.ValueChanging += new System.EventHandler(this.numValueChanging);
			this.numRotateY.ValueChanged += new System.EventHandler(this.numValueChanged);
			// 
			// numRotateX
			// 
			this.numRotateX.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numRotateX, "numRotateX");
			this.numRotateX.MaxValue = 6.2831853071795862D;
			this.numRotateX.MinValue = -6.2831853071795862D;
			this.numRotateX.Name = "numRotateX";
			this.numRotateX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Angle;
			this.numRotateX.ValueChanging += new System.EventHandler(this.numValueChanging);
			this.numRotateX.ValueChanged += new System.EventHandler(this.numValueChanged);
			// 
			// grpScale
			// 
			this.grpScale.Controls.Add(this.lblScaleZ);
			this.grpScale.Controls.Add(this.numScaleZ);
			this.grpScale.Controls.Add(this.lblScaleY);
			this.grpScale.Controls.Add(this.lblScaleX);
			this.grpScale.Controls.Add(this.numScaleY);
			this.grpScale.Controls.Add(this.numScaleX);
			resources.ApplyResources(this.grpScale, "grpScale");
			this.grpScale.Name = "grpScale";
			this.grpScale.TabStop = false;
			// 
			// lblScaleZ
			// 
			resources.ApplyResources(this.lblScaleZ, "lblScaleZ");
			this.lblScaleZ.Name = "lblScaleZ";
			// 
			// numScaleZ
			// 
			this.numScaleZ.BackColor = System.Drawing.Color.Transparent;
			this.numScaleZ.DecimalPlaces = 4;
			resources.ApplyResources(this.numScaleZ, "numScaleZ");
			this.numScaleZ.MaxValue = 10000D;
			this.numScaleZ.MinValue = 0.0001D;
			this.numScaleZ.Name = "numScaleZ";
			this.numScaleZ.ValueChanging += new System.EventHandler(this.numValueChanging);
			this.numScaleZ.ValueChanged += new System.EventHandler(this.numValueChanged);
			// 
			// lblScaleY
			// 
			resources.ApplyResources(this.lblScaleY, "lblScaleY");
			this.lblScaleY.Name = "lblScaleY";
			// 
			// lblScaleX
			// 
			resources.ApplyResources(this.lblScaleX, "lblScaleX");
			this.lblScaleX.Name = "lblScaleX";
			// 
			// numScaleY
			// 
			this.numScaleY.BackColor = System.Drawing.Color.Transparent;
			this.numScaleY.DecimalPlaces = 4;
			resources.ApplyResources(this.numScaleY, "numScaleY");
			this.numScaleY.MaxValue = 10000D;
			this.numScaleY.MinValue = 0.0001D;
			this.numScaleY.Name = "numScaleY";
			this.numScaleY.ValueChanging += new System.EventHandler(this.numValueChanging);
			this.numScaleY.ValueChanged += new System.EventHandler(this.numValueChanged);
			// 
			// numScaleX
			// 
			this.numScaleX.BackColor = System.Drawing.Color.Transparent;
			this.numScaleX.DecimalPlaces = 4;
			resources.ApplyResources(this.numScaleX, "numScaleX");
			this.numScaleX.MaxValue = 10000D;
			this.numScaleX.MinValue = 0.0001D;
			this.numScaleX.Name = "numScaleX";
			this.numScaleX.ValueChanging += new System.EventHandler(this.numValueChanging);
			this.numScaleX.ValueChanged += new System.EventHandler(this.numValueChanged);
			// 
			// TransformEditor
			// 
			this.Controls.Add(this.grpScale);
			this.Controls.Add(this.grpRotation);
			this.Controls.Add(this.grpTranslation);
			this.Name = "TransformEditor";
			resources.ApplyResources(this, "$this");
			this.grpTranslation.ResumeLayout(false);
			this.grpTranslation.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numMoveZ)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numMoveY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numMoveX)).EndInit();
			this.grpRotation.ResumeLayout(false);
			this.grpRotation.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numRotateZ)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numRotateY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numRotateX)).EndInit();
			this.grpScale.ResumeLayout(false);
			this.grpScale.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numScaleZ)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numScaleY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numScaleX)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion Private Methods
	}
}// namespace Torvolio.CyGUI.Controls
