/*
 * Drop-down split button that edits a Transform3D through a TransformEditor popup. Its text shows
 * the transform's position, and it is disabled while no transform is set. The popup is built once,
 * on the first drop down, and reused after that. The editor's change notifications update the text
 * and are raised again from this control as TransformationChanged, and closing the popup raises
 * PopupClosed.
 */
using Torvolio.CyMath;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Controls
{
    //=============================================================================
    //
    //  Class : TransformSelector
    //
    //-----------------------------------------------------------------------------
    // <summary>TransformSelector</summary>
    [ToolboxItem( true )]
	public class TransformSelector : DropDownSplitButton
	{
		//===================================================
		#region Members		  

		//---------------------------------------------
		//
		//  Controls
		//
		private Transform3D				transformation		= null;	
		/// <summary>
		/// Created with the popup on first drop down and reused for every later opening.
		/// </summary>
		private TransformEditor			editor				= null;
		
        #endregion Members


		//===================================================
		#region Events
		
		// Occurs when the user changed the transformation of the property 'TextureTransform'
        [Description( "Occurs when the user changed the transformation of the property 'TextureTransform." )]
        public event EventHandler	TransformationChanged;

        // Occurs after the popup control has been closed
        [Description( "Occurs after the popup control has been closed." )]
        public event EventHandler   PopupClosed;

		#endregion Events


		//===================================================
		#region Public Methods


		//---------------------------------------------
		//
		//  Constructor
		//
		public TransformSelector()
		{
			InitializeComponent();
		}


		//---------------------------------------------
		//
		//  ShowDropDown
		//
		protected override void ShowDropDown()
		{
			// Runs only on the first opening, so the handlers below are attached once.
			if ( controlContainer == null )
			{
				editor					= new TransformEditor();
				// Escape inside the editor closes the popup.
				editor.KeyDown			+= (s,e) => { if ( e.KeyCode == Keys.Escape ) controlContainer.Close(); };
				// Every edit refreshes the position text before the event is passed on with this
				// control as sender.
				editor.TransformationChanged += (s,e) => { UpdateText(); if ( TransformationChanged != null ) TransformationChanged( this, null ); };
				ControlContainer		= new DropDownControlContainer( editor );                
                
				// Closed is subscribed only if assigning ControlContainer actually set the
				// container field.
				if ( controlContainer != null )
                    controlContainer.Closed += (s,e) => { if ( PopupClosed != null ) PopupClosed( this, null ); };
			}
			// The editor is reloaded on every opening, so changes made to the transform outside
			// the popup show up.
			editor.Transformation = transformation;
			base.ShowDropDown();
		}


		//---------------------------------------------
		//
		//  Transformation
		//
        [Browsable( false ), DesignerSerializationVisibilityAttribute( DesignerSerializationVisibility.Hidden )]
		public Transform3D Transformation
		{
			get { return transformation; }
			set
			{
				transformation = value;
				UpdateText();
			}
		}


		//---------------------------------------------
		//
		//  TransformationMatrix
		//
        [Browsable( false ), DesignerSerializationVisibilityAttribute( DesignerSerializationVisibility.Hidden )]
		public Matrix4 TransformationMatrix
		{
			get
            {
                // Gives null rather than a matrix when no transform is set.
                if ( transformation != null )
                    return transformation.Matrix;
                return null;
            }
			set
			{
				// Setting a matrix with no transform creates one, which also enables the button
				// via UpdateText.
				if ( transformation == null )
                    transformation = new Transform3D();
                transformation.Matrix = value;
				UpdateText();
			}
		}


		//---------------------------------------------
		//
		//  InvokeTransformationChange
		//
		public void InvokeTransformationChange()
		{
			// For callers that changed the transform object directly, so the text and listeners
			// catch up.
			UpdateText();
			if ( TransformationChanged != null )
				TransformationChanged( this, null );
		}

		#endregion Public Methods


		//===================================================
		#region Private Methods


		//---------------------------------------------
		//
		//  UpdateText
		//
		private void UpdateText()
		{
			if ( transformation == null )
			{
				// With no transform the button is disabled and blank.
				Enabled = false;
				Text	= string.Empty;
				return;
			}
			Enabled = true;

			Vector3		translate = transformation.ExtractTranslate();
			// Each part shows three decimals, e.g. a translation of (12.5, 0, -3) reads "Position
			// 12.500 / 0.000 / -3.000".
			Text = string.Format( "Position {0:###0.000} / {1:###0.000} / {2:###0.000}", translate.x, translate.y, translate.z );
		}


		//---------------------------------------------
		//
		//  InitializeComponent
		//
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TransformSelector));
			this.SuspendLayout();
			// 
			// TransformSelector
			// 
			resources.ApplyResources(this, "$this");
			this.SplitButton = false;
			this.ResumeLayout(false);

		}
        #endregion Private Methods
	}// TransformSelector
}// namespace Torvolio.CyGUI.Controls
