/*
 * A one-value data object and its page for the dialog tests: NameData adds a NamePage bound to
 * itself, and the page copies Name into its text box or back, in the direction the dialog asks
 * for.
 */
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyGUI.Tests
{
    /// <summary>A data object with one value, edited by one page.</summary>
    public class NameData : CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        public string Name = "";

        public NameData() { }
        public NameData(NameData source) : base(source) { Name = source.Name; }

        /// <summary>
        /// Clone goes through the copy constructor, so a clone carries Name with it.
        /// </summary>
        public override object Clone() { return new NameData(this); }
        public override void CopyValuesTo(CyDialogData destination) { ((NameData)destination).Name = Name; }

        public bool AddDialogPages(CyDialogPageArgs args)
        {
            NamePage page = new NamePage();
            page.SetDataReference(this);
            args.AddDialogPage(page);
            return true;
        }

        public bool ReadDefaults(CyDialogDefaultsEventArgs e)
        {
            // Without a config category nothing is read or written and false is returned; Name is
            // stored under the key "Name" and read back with an empty default.
            if (e.ConfigCategory == null) return false;
            Name = e.ConfigCategory.GetValue("Name", "");
            return true;
        }

        public bool WriteDefaults(CyDialogDefaultsEventArgs e)
        {
            if (e.ConfigCategory == null) return false;
            e.ConfigCategory.SetValue("Name", Name);
            return true;
        }
    }

    /// <summary>The page of NameData: a text box for its value.</summary>
    public class NamePage : CyUserDialogPage
    {
        public readonly TextBox Box = new TextBox();

        public NamePage()
        {
            Text = "Name";
            Controls.Add(Box);
            Box.TextChanged += (s, e) => OnDialogPageChanged(this, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool toData)
        {
            NameData data = Data as NameData;
            // The flag makes a call that arrives while a copy is under way do nothing, and with no
            // NameData attached there is nothing to copy.
            if (data == null || updatingDialogData) return UpdateDialogDataResult.NoOperation;
            updatingDialogData = true;
            if (toData) data.Name = Box.Text; else Box.Text = data.Name;
            updatingDialogData = false;
            return UpdateDialogDataResult.DataValidated;
        }
    }
}
