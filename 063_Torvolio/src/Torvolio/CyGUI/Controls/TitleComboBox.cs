namespace Torvolio.CyGUI.Controls
{
	using System.ComponentModel;
	using System.Windows.Forms;

	/// <summary>
	/// A customized <see cref="ComboBox"/>
	/// </summary>
	[ToolboxItem(true)]
	public class TitleComboBox : ComboBox, ISupportInitialize
	{
		public TitleComboBox()
		{
			// DropDown lets the user type a title that is not in the list.
			DropDownStyle = ComboBoxStyle.DropDown;
		}

		#region ISupportInitialize Members

		/// <summary>
		/// Each BeginInit/EndInit pair leaves exactly the two resource titles, replacing any items
		/// set before.
		/// </summary>
		public void BeginInit()
		{
			// Clear all Items 
			Items.Clear();
		}

		public void EndInit()
		{
			// Populate the Combo box with the default title Items
			m_PopulateComboBox();
		}

		private void m_PopulateComboBox()
		{
			Items.Add(ResourceHelper.GetString("strTitleMan"));
			Items.Add(ResourceHelper.GetString("strTitleWoman"));
		}

		#endregion
	}
}
