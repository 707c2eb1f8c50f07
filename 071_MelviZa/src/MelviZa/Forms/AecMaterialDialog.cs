/*
 * Dialog for choosing an AEC material, with OK and Cancel buttons and a material selector that the
 * constructor builds in code inside the group box. The dialog starts with a clone of the default
 * material in its own list. SetDefaultMaterial then preselects a named material from the database,
 * and each change in the selector replaces the material that the AecMaterial property returns.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using MelviZa.Ifc;
using devDept.Eyeshot.Entities;
using MelviZa.Core;


namespace MelviZa.Forms
{
	public class AecMaterialDialog : System.Windows.Forms.Form
	{

		
		/// <summary>
		/// Selector control placed inside groupBox1; the constructor creates it, not
		/// InitializeComponent.
		/// </summary>
		private AECMaterialSelector составнойАдаптерВыбораМатериала;

		
		private AECMaterial material;

		#region Дизайнер

		/// <summary> 
		/// Обязательная переменная конструктора.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary> 
		/// Освободить все используемые ресурсы.
		/// </summary>
		/// <param name="disposing">истинно, если управляемый ресурс должен быть удален; иначе ложно.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Код, автоматически созданный конструктором форм Windows

		/// <summary> 
		/// Требуемый метод для поддержки конструктора - не изменяйте 
		/// содержимое этого метода с помощью редактора кода.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AecMaterialDialog));
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this._cancel = new Infragistics.Win.Misc.UltraButton();
			this._ok = new Infragistics.Win.Misc.UltraButton();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			resources.ApplyResources(this.groupBox1, "groupBox1");
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.TabStop = false;
			// 
			// _cancel
			// 
			resources.ApplyResources(this._cancel, "_cancel");
			this._cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this._cancel.Name = "_cancel";
			// 
			// _ok
			// 
			resources.ApplyResources(this._ok, "_ok");
			this._ok.DialogResult = System.Windows.Forms.DialogResult.OK;
			this._ok.Name = "_ok";
			// 
			// AecMaterialDialog
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this._cancel);
			this.Controls.Add(this._ok);
			this.Controls.Add(this.groupBox1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.Name = "AecMaterialDialog";
			this.toolTip1.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.Load += new System.EventHandler(this.AecMaterialDialog_Load);
			this.ResumeLayout(false);

		}


		#endregion
		#endregion
		private System.Windows.Forms.GroupBox groupBox1;
		private UltraButton _cancel;
		private UltraButton _ok;
		private ToolTip toolTip1;

		
		/// <summary>
		/// Choices offered to the selector. Its first entry is the default clone added in the
		/// constructor, and SetDefaultMaterial falls back to that entry.
		/// </summary>
		private AECMaterialList materials = new AECMaterialList();

		public AecMaterialDialog()
		{			
			InitializeComponent();
			material = AECMaterial.Default.Clone() as AECMaterial;
			int index = materials.Add(material);
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(AecMaterialDialog));
			составнойАдаптерВыбораМатериала = new AECMaterialSelector();
			// Offset by 4 and 20 from the group box's location.
			int x = groupBox1.Location.X + 4;
			int y = groupBox1.Location.Y + 20;
			составнойАдаптерВыбораМатериала.Location = new Point(x, y);
			// Resources and the name are applied between BeginInit and EndInit, using the key from
			// StringTable entry 2807.
			составнойАдаптерВыбораМатериала.BeginInit();
			groupBox1.Controls.Add(составнойАдаптерВыбораМатериала);
			componentResourceManager.ApplyResources(составнойАдаптерВыбораМатериала, StringTable.Get(2807));
			составнойАдаптерВыбораМатериала.Name = StringTable.Get(2807);
			составнойАдаптерВыбораМатериала.EndInit();
			составнойАдаптерВыбораМатериала.MaterialChanged += OnMaterialChanged;
		}

		
		public IAECMaterial AecMaterial
		{
			get
			{
				return material;
			}
		}

		
		/// <summary>
		/// Any exception while reading the selector's material is ignored, and the previous
		/// material is kept.
		/// </summary>
		private void OnMaterialChanged(object sender, EventArgs e)
		{
			try
			{
				material = составнойАдаптерВыбораМатериала.Material;
			}
			catch
			{
			}
		}

		/// <summary>
		/// A material found by name is added to the list once and then selected; an unknown name
		/// selects index 0, the default clone.
		/// </summary>
		public void SetDefaultMaterial(string name)
		{
			IAECMaterial mAuxiliary = AECManager.MaterialDatabase.FindMaterial(name);
			if (mAuxiliary != null)
			{
				if (!materials.Contains(mAuxiliary))
				{
					materials.Add(mAuxiliary);
				}
				составнойАдаптерВыбораМатериала.InitializeSelection(materials, mAuxiliary);
				return;
			}
			составнойАдаптерВыбораМатериала.InitializeSelection(materials, 0);
		}

		private void AecMaterialDialog_Load(object sender, EventArgs e)
		{
		}
	}
}
