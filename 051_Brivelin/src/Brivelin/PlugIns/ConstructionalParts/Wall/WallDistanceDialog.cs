/*
 * A dialog with a single numeric field for the parallel-wall distance, tied to a WallToolData
 * through UpdateDialogData. Passing true copies the editor value into ParallelDistance, and
 * passing false loads ParallelDistance into the editor. The editor's change events go to the base
 * class's OnDialogChanging and OnDialogChanged handlers.
 */
namespace Brivelin.PlugIns.ConstructionalParts.Wall
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using Brivelin.CyGUI.Controls;
	using Brivelin.CyGUI.Base;

	/// <summary>
	/// 平行壁の距離を入力するダイアログです。
	/// </summary>
	public class WallDistanceDialog : CyDialog
	{
		private NumericEditor edtDistance;
		private System.Windows.Forms.Label lblDistance;
		/// <summary>
		/// 必要なデザイナ変数です。
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// The flags place the OK and Cancel buttons on the left and the buttons at the top.
		/// </summary>
		public WallDistanceDialog() : base(DialogCreateFlags.OkCancel_Left | DialogCreateFlags.Buttons_Top)
		{
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();

			// The distance editor gets focus when the dialog opens.
			initiallyFocusedControl = edtDistance;

			edtDistance.ValueChanging += new EventHandler(OnDialogChanging);
			edtDistance.ValueChanged += new EventHandler(OnDialogChanged);
		}

		/// <summary>
		/// 使用されているリソースに後処理を実行します。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows フォーム デザイナで生成されたコード

		//---------------------------------------------
		// フォーム状態
		//---------------------------------------------
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Guards against re-entry, since setting the editor value can raise change events that
			// call back into this method.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.NoChanges;
			}

			WallToolData tool = Data as WallToolData;
			if (tool == null)
			{
				// Without a WallToolData there is nothing to read or write, so the dialog is
				// reported as not valid.
				return UpdateDialogDataResult.NotValid;
			}

			updatingDialogData = true;

			UpdateDialogDataResult result;
			if (updateDialogData)
			{
				tool.ParallelDistance = edtDistance.Value;
				result = UpdateDialogDataResult.FromFormControl;
			}
			else
			{
				edtDistance.Value = tool.ParallelDistance;
				result = UpdateDialogDataResult.FromDialogData;
			}
			updatingDialogData = false;
			return result;
		}

		//---------------------------------------------
		// デザイナ サポートに必要なメソッドです。 
		// 変更内容はこのメソッドの内容をエディタでコード編集しないでください。
		//---------------------------------------------
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WallDistanceDialog));
			this.edtDistance = new NumericEditor();
			this.lblDistance = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.edtDistance)).BeginInit();
			this.SuspendLayout();
			// 
			// edtDistance
			// 
			this.edtDistance.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.edtDistance, "edtDistance");
			this.edtDistance.Name = "edtDistance";
			this.edtDistance.Value = 1F;
			this.edtDistance.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Double;
			// 
			// lblDistance
			// 
			resources.ApplyResources(this.lblDistance, "lblDistance");
			this.lblDistance.Name = "lblDistance";
			// 
			// WallDistanceDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.lblDistance);
			this.Controls.Add(this.edtDistance);
			this.Name = "WallDistanceDialog";
			this.Controls.SetChildIndex(this.edtDistance, 0);
			this.Controls.SetChildIndex(this.lblDistance, 0);
			((System.ComponentModel.ISupportInitialize)(this.edtDistance)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
