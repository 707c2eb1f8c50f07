using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Lets the user choose in a dialog which kinds of objects the printed pictures of a detail
	/// show, and writes the choice into the detail's picture settings.
	/// </summary>
	public class PictureSettingPropertyController
	{
		private readonly PsiDetailProperties detailProperties;

		public PictureSettingPropertyController(PsiDetailProperties detailProperties)
		{
			this.detailProperties = detailProperties;
		}

		/// <summary>
		/// Shows one check box per object type; with OK the checked states become the picture
		/// settings of the detail. Without detail properties nothing is shown.
		/// </summary>
		public DialogResult ShowSettingsDialog()
		{
			if (detailProperties == null)
			{
				return DialogResult.Cancel;
			}
			PictureSettingProperties settings = detailProperties.PictureSettings ?? new PictureSettingProperties();
			List<PropertyInfo> flags = new List<PropertyInfo>();
			foreach (PropertyInfo info in typeof(PictureSettingProperties).GetProperties())
			{
				if (info.PropertyType == typeof(bool) && info.CanWrite)
				{
					flags.Add(info);
				}
			}

			using (Form form = new Form())
			using (CheckedListBox list = new CheckedListBox())
			using (Button ok = new Button())
			using (Button cancel = new Button())
			{
				form.Text = ResourceHelper.GetString("strPictureSettings");
				form.FormBorderStyle = FormBorderStyle.FixedDialog;
				form.StartPosition = FormStartPosition.CenterParent;
				form.MinimizeBox = false;
				form.MaximizeBox = false;
				form.ShowInTaskbar = false;
				form.ClientSize = new Size(300, 420);
				list.CheckOnClick = true;
				list.SetBounds(8, 8, 284, 370);
				foreach (PropertyInfo info in flags)
				{
					list.Items.Add(ResourceHelper.GetString("strPictureSetting" + info.Name), (bool)info.GetValue(settings, null));
				}
				ok.Text = "OK";
				ok.DialogResult = DialogResult.OK;
				ok.SetBounds(136, 386, 75, 26);
				cancel.Text = ResourceHelper.GetString("strCancel");
				cancel.DialogResult = DialogResult.Cancel;
				cancel.SetBounds(217, 386, 75, 26);
				form.Controls.Add(list);
				form.Controls.Add(ok);
				form.Controls.Add(cancel);
				form.AcceptButton = ok;
				form.CancelButton = cancel;

				DialogResult result = form.ShowDialog();
				if (result == DialogResult.OK)
				{
					PictureSettingProperties changed = settings.Clone();
					for (int i = 0; i < flags.Count; i++)
					{
						flags[i].SetValue(changed, list.GetItemChecked(i), null);
					}
					detailProperties.PictureSettings = changed;
				}
				return result;
			}
		}
	}
}
