/*
 * Edits a WalkthroughSettings object through six numeric editors, laid out with four drop-down
 * lists and their labels in two group boxes. UpdateDialogData copies the six values from the
 * settings into the editors when its flag is false, and from the editors back into the settings
 * when it is true. It uses the inherited updatingDialogData flag to turn away calls made while a
 * transfer is running. The controls and their starting values come from InitializeComponent at
 * construction, and each control's layout is applied from the page's resources.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// Summary description for WalkthroughSettingsPage.
	/// </summary>
	public class WalkthroughSettingsPage : Torvolio.CyGUI.Base.CyUserDialogPage
	{
		public WalkthroughSettingsPage()
		{
			InitializeComponent();
		}

		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.ComboBox comboBoxMoveForward;
		private Torvolio.CyGUI.Controls.NumericEditor numericEditorMovementSpeed;
		private System.Windows.Forms.Label labelMoveForward;
		private System.Windows.Forms.ComboBox comboBoxMoveBackward;
		private System.Windows.Forms.Label labelMoveBackward;
		private System.Windows.Forms.ComboBox comboBoxMoveLeft;
		private System.Windows.Forms.Label labelMoveLeft;
		private System.Windows.Forms.ComboBox comboBoxMoveRight;
		private System.Windows.Forms.Label labelMoveRight;
		private System.Windows.Forms.Label labelMovementSpeed;
		private Torvolio.CyGUI.Controls.NumericEditor numericEditorRotationSensitivity;
		private System.Windows.Forms.Label labelRotationSensitivity;
		private System.Windows.Forms.Label labelRotationSpeed;
		private Torvolio.CyGUI.Controls.NumericEditor numericEditorRotationSpeed;
		private System.Windows.Forms.Label labelShift;
		private System.Windows.Forms.Label labelShiftSpeedupFactor;
		private Torvolio.CyGUI.Controls.NumericEditor numericEditorShiftSpeedupFactor;
		private System.Windows.Forms.Label labelElevation;
		private Torvolio.CyGUI.Controls.NumericEditor numericEditorElevationPerPixel;
		private System.Windows.Forms.Label labelElevationPerPixel;
		private System.Windows.Forms.Label labelInitialHeightOfEye;
		private Torvolio.CyGUI.Controls.NumericEditor numericEditorInitialEyeHeight;
		private System.Windows.Forms.GroupBox groupBoxSpeed;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		#region Code auto generate
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Returns getDone after loading the controls, setDone after storing into the settings,
		/// unknownData when Data is not a WalkthroughSettings object, and nothing while a transfer
		/// is already under way.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if ( updatingDialogData )
				return UpdateDialogDataResult.nothing;

			// The flag is raised before the type check here, so the unknownData branch must lower
			// it again; otherwise every later call would return nothing.
			updatingDialogData = true;

			WalkthroughSettings settings = Data as WalkthroughSettings;
			if ( settings == null )
			{
				updatingDialogData = false;
				return UpdateDialogDataResult.unknownData;
			}

			UpdateDialogDataResult result;

			if ( ! updateDialogData )
			{
				// transfer data from project to dialog
				numericEditorElevationPerPixel.Value	= settings.ElevationPerPixel;
				numericEditorInitialEyeHeight.Value		= settings.InitialEyeHeight;
				numericEditorMovementSpeed.Value		= settings.MovementSpeed;
				numericEditorRotationSensitivity.Value	= settings.RotationSensitivity;
				numericEditorRotationSpeed.Value		= settings.RotationSpeed;
				numericEditorShiftSpeedupFactor.Value	= settings.ShiftSpeedupFactor;

				result = UpdateDialogDataResult.getDone;
			}
			else
			{
				// transfer data from dialog to project
				settings.ElevationPerPixel				= numericEditorElevationPerPixel.Value;
				settings.InitialEyeHeight				= numericEditorInitialEyeHeight.Value;
				settings.MovementSpeed					= numericEditorMovementSpeed.Value;
				settings.RotationSensitivity			= numericEditorRotationSensitivity.Value;
				settings.RotationSpeed					= numericEditorRotationSpeed.Value;
				settings.ShiftSpeedupFactor				= numericEditorShiftSpeedupFactor.Value;

				result = UpdateDialogDataResult.setDone;
			}

			// The flag is lowered after both directions, so the next call can transfer again.
			updatingDialogData = false;

			return result;
		}

		/// <summary>
		/// Sets starting values that hold until the first load: eye height 1.7, movement speed 2.5,
		/// rotation speed 0.75, elevation per pixel 0.1, and 1 for the shift and rotation
		/// sensitivity factors. ValueType marks eye height, movement speed and elevation as Length,
		/// the two factors as Movement, and rotation speed as Velocity.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WalkthroughSettingsPage));
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.comboBoxMoveLeft = new System.Windows.Forms.ComboBox();
			this.labelMoveLeft = new System.Windows.Forms.Label();
			this.comboBoxMoveBackward = new System.Windows.Forms.ComboBox();
			this.labelMoveBackward = new System.Windows.Forms.Label();
			this.comboBoxMoveRight = new System.Windows.Forms.ComboBox();
			this.labelMoveRight = new System.Windows.Forms.Label();
			this.comboBoxMoveForward = new System.Windows.Forms.ComboBox();
			this.labelMoveForward = new System.Windows.Forms.Label();
			this.numericEditorInitialEyeHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.labelInitialHeightOfEye = new System.Windows.Forms.Label();
			this.numericEditorShiftSpeedupFactor = new Torvolio.CyGUI.Controls.NumericEditor();
			this.labelShiftSpeedupFactor = new System.Windows.Forms.Label();
			this.numericEditorRotationSensitivity = new Torvolio.CyGUI.Controls.NumericEditor();
			this.labelRotationSensitivity = new System.Windows.Forms.Label();
			this.labelRotationSpeed = new System.Windows.Forms.Label();
			this.numericEditorRotationSpeed = new Torvolio.CyGUI.Controls.NumericEditor();
			this.labelShift = new System.Windows.Forms.Label();
			this.numericEditorElevationPerPixel = new Torvolio.CyGUI.Controls.NumericEditor();
			this.labelElevationPerPixel = new System.Windows.Forms.Label();
			this.labelElevation = new System.Windows.Forms.Label();
			this.numericEditorMovementSpeed = new Torvolio.CyGUI.Controls.NumericEditor();
			this.labelMovementSpeed = new System.Windows.Forms.Label();
			this.groupBoxSpeed = new System.Windows.Forms.GroupBox();
			this.groupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorInitialEyeHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorShiftSpeedupFactor)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorRotationSensitivity)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorRotationSpeed)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorElevationPerPixel)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorMovementSpeed)).BeginInit();
			this.groupBoxSpeed.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.comboBoxMoveLeft);
			this.groupBox1.Controls.Add(this.labelMoveLeft);
			this.groupBox1.Controls.Add(this.comboBoxMoveBackward);
			this.groupBox1.Controls.Add(this.labelMoveBackward);
			this.groupBox1.Controls.Add(this.comboBoxMoveRight);
			this.groupBox1.Controls.Add(this.labelMoveRight);
			this.groupBox1.Controls.Add(this.comboBoxMoveForward);
			this.groupBox1.Controls.Add(this.labelMoveForward);
			resources.ApplyResources(this.groupBox1, A.PP.L(43688));
			this.groupBox1.Name = A.PP.L(43688);
			this.groupBox1.TabStop = false;
			// 
			// comboBoxMoveLeft
			// 
			this.comboBoxMoveLeft.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.comboBoxMoveLeft, A.PP.L(43717));
			this.comboBoxMoveLeft.Name = A.PP.L(43717);
			// 
			// labelMoveLeft
			// 
			resources.ApplyResources(this.labelMoveLeft, A.PP.L(43740));
			this.labelMoveLeft.Name = A.PP.L(43740);
			// 
			// comboBoxMoveBackward
			// 
			this.comboBoxMoveBackward.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.comboBoxMoveBackward, A.PP.L(43763));
			this.comboBoxMoveBackward.Name = A.PP.L(43763);
			// 
			// labelMoveBackward
			// 
			resources.ApplyResources(this.labelMoveBackward, A.PP.L(43784));
			this.labelMoveBackward.Name = A.PP.L(43784);
			// 
			// comboBoxMoveRight
			// 
			this.comboBoxMoveRight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.comboBoxMoveRight, A.PP.L(43805));
			this.comboBoxMoveRight.Name = A.PP.L(43805);
			// 
			// labelMoveRight
			// 
			resources.ApplyResources(this.labelMoveRight, A.PP.L(43826));
			this.labelMoveRight.Name = A.PP.L(43826);
			// 
			// comboBoxMoveForward
			// 
			this.comboBoxMoveForward.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.comboBoxMoveForward, A.PP.L(43847));
			this.comboBoxMoveForward.Name = A.PP.L(43847);
			// 
			// labelMoveForward
			// 
			resources.ApplyResources(this.labelMoveForward, A.PP.L(43874));
			this.labelMoveForward.Name = A.PP.L(43874);
			// 
			// numericEditorInitialEyeHeight
			// 
			this.numericEditorInitialEyeHeight.BackColor = System.Drawing.Color.Transparent;
			this.numericEditorInitialEyeHeight.DecimalPlaces = 2;
			this.numericEditorInitialEyeHeight.LabelWidth = 20;
			resources.ApplyResources(this.numericEditorInitialEyeHeight, A.PP.L(43901));
			this.numericEditorInitialEyeHeight.MaxValue = 10d;
			this.numericEditorInitialEyeHeight.MinValue = 0.05;
			this.numericEditorInitialEyeHeight.Name = A.PP.L(43901);
			this.numericEditorInitialEyeHeight.Value = 1.7;
			this.numericEditorInitialEyeHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// labelInitialHeightOfEye
			// 
			resources.ApplyResources(this.labelInitialHeightOfEye, A.PP.L(43940));
			this.labelInitialHeightOfEye.Name = A.PP.L(43940);
			// 
			// numericEditorShiftSpeedupFactor
			// 
			this.numericEditorShiftSpeedupFactor.BackColor = System.Drawing.Color.Transparent;
			this.numericEditorShiftSpeedupFactor.LabelWidth = 20;
			resources.ApplyResources(this.numericEditorShiftSpeedupFactor, A.PP.L(43979));
			this.numericEditorShiftSpeedupFactor.MaxValue = 10d;
			this.numericEditorShiftSpeedupFactor.MinValue = 0.1;
			this.numericEditorShiftSpeedupFactor.Name = A.PP.L(43979);
			this.numericEditorShiftSpeedupFactor.Value = 1d;
			this.numericEditorShiftSpeedupFactor.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Movement;
			// 
			// labelShiftSpeedupFactor
			// 
			resources.ApplyResources(this.labelShiftSpeedupFactor, A.PP.L(44022));
			this.labelShiftSpeedupFactor.Name = A.PP.L(44022);
			// 
			// numericEditorRotationSensitivity
			// 
			this.numericEditorRotationSensitivity.BackColor = System.Drawing.Color.Transparent;
			this.numericEditorRotationSensitivity.LabelWidth = 20;
			resources.ApplyResources(this.numericEditorRotationSensitivity, A.PP.L(44065));
			this.numericEditorRotationSensitivity.MaxValue = 2d;
			this.numericEditorRotationSensitivity.MinValue = 0.1;
			this.numericEditorRotationSensitivity.Name = A.PP.L(44065);
			this.numericEditorRotationSensitivity.Value = 1d;
			this.numericEditorRotationSensitivity.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Movement;
			// 
			// labelRotationSensitivity
			// 
			resources.ApplyResources(this.labelRotationSensitivity, A.PP.L(44110));
			this.labelRotationSensitivity.Name = A.PP.L(44110);
			// 
			// labelRotationSpeed
			// 
			resources.ApplyResources(this.labelRotationSpeed, A.PP.L(44155));
			this.labelRotationSpeed.Name = A.PP.L(44155);
			// 
			// numericEditorRotationSpeed
			// 
			this.numericEditorRotationSpeed.BackColor = System.Drawing.Color.Transparent;
			this.numericEditorRotationSpeed.DecimalPlaces = 2;
			this.numericEditorRotationSpeed.LabelWidth = 20;
			resources.ApplyResources(this.numericEditorRotationSpeed, A.PP.L(44182));
			this.numericEditorRotationSpeed.MaxValue = 10d;
			this.numericEditorRotationSpeed.MinValue = 0.05;
			this.numericEditorRotationSpeed.Name = A.PP.L(44182);
			this.numericEditorRotationSpeed.Value = 0.75;
			this.numericEditorRotationSpeed.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Velocity;
			// 
			// labelShift
			// 
			resources.ApplyResources(this.labelShift, A.PP.L(44215));
			this.labelShift.Name = A.PP.L(44215);
			// 
			// numericEditorElevationPerPixel
			// 
			this.numericEditorElevationPerPixel.BackColor = System.Drawing.Color.Transparent;
			this.numericEditorElevationPerPixel.DecimalPlaces = 2;
			this.numericEditorElevationPerPixel.LabelWidth = 20;
			resources.ApplyResources(this.numericEditorElevationPerPixel, A.PP.L(44248));
			this.numericEditorElevationPerPixel.MaxValue = 2d;
			this.numericEditorElevationPerPixel.MinValue = 0.05;
			this.numericEditorElevationPerPixel.Name = A.PP.L(44248);
			this.numericEditorElevationPerPixel.Value = 0.1;
			this.numericEditorElevationPerPixel.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// labelElevationPerPixel
			// 
			resources.ApplyResources(this.labelElevationPerPixel, A.PP.L(44289));
			this.labelElevationPerPixel.Name = A.PP.L(44289);
			// 
			// labelElevation
			// 
			resources.ApplyResources(this.labelElevation, A.PP.L(44330));
			this.labelElevation.Name = A.PP.L(44330);
			// 
			// numericEditorMovementSpeed
			// 
			this.numericEditorMovementSpeed.BackColor = System.Drawing.Color.Transparent;
			this.numericEditorMovementSpeed.DecimalPlaces = 2;
			this.numericEditorMovementSpeed.LabelWidth = 20;
			resources.ApplyResources(this.numericEditorMovementSpeed, A.PP.L(44357));
			this.numericEditorMovementSpeed.MaxValue = 10d;
			this.numericEditorMovementSpeed.MinValue = 0.05;
			this.numericEditorMovementSpeed.Name = A.PP.L(44357);
			this.numericEditorMovementSpeed.Value = 2.5;
			this.numericEditorMovementSpeed.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// labelMovementSpeed
			// 
			resources.ApplyResources(this.labelMovementSpeed, A.PP.L(44390));
			this.labelMovementSpeed.Name = A.PP.L(44390);
			// 
			// groupBoxSpeed
			// 
			this.groupBoxSpeed.Controls.Add(this.numericEditorInitialEyeHeight);
			this.groupBoxSpeed.Controls.Add(this.numericEditorMovementSpeed);
			this.groupBoxSpeed.Controls.Add(this.labelInitialHeightOfEye);
			this.groupBoxSpeed.Controls.Add(this.labelMovementSpeed);
			this.groupBoxSpeed.Controls.Add(this.numericEditorShiftSpeedupFactor);
			this.groupBoxSpeed.Controls.Add(this.labelElevation);
			this.groupBoxSpeed.Controls.Add(this.labelShiftSpeedupFactor);
			this.groupBoxSpeed.Controls.Add(this.labelElevationPerPixel);
			this.groupBoxSpeed.Controls.Add(this.numericEditorRotationSensitivity);
			this.groupBoxSpeed.Controls.Add(this.numericEditorElevationPerPixel);
			this.groupBoxSpeed.Controls.Add(this.labelRotationSensitivity);
			this.groupBoxSpeed.Controls.Add(this.labelShift);
			this.groupBoxSpeed.Controls.Add(this.labelRotationSpeed);
			this.groupBoxSpeed.Controls.Add(this.numericEditorRotationSpeed);
			resources.ApplyResources(this.groupBoxSpeed, A.PP.L(44423));
			this.groupBoxSpeed.Name = A.PP.L(44423);
			this.groupBoxSpeed.TabStop = false;
			// 
			// WalkthroughSettingsPage
			// 
			this.Controls.Add(this.groupBoxSpeed);
			this.Controls.Add(this.groupBox1);
			this.Name = A.PP.L(44452);
			resources.ApplyResources(this, A.PP.L(8086));
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorInitialEyeHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorShiftSpeedupFactor)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorRotationSensitivity)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorRotationSpeed)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorElevationPerPixel)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditorMovementSpeed)).EndInit();
			this.groupBoxSpeed.ResumeLayout(false);
			this.groupBoxSpeed.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
