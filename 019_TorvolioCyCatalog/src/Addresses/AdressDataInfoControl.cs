using System.Collections.Generic;
using System.Windows.Forms;

namespace Torvolio.CyCatalog.Addresses
{
    /// <summary>
    /// The address view of the catalog: lists the addresses of the address catalog, one row each
    /// with company, name, postal code, town, phone and e-mail.
    /// </summary>
    public class AdressDataInfoControl : UserControl
    {
        private readonly ListView listAddresses;
        private SortOrder sortOrder = SortOrder.None;

        public AdressDataInfoControl()
        {
            listAddresses = new ListView();
            listAddresses.Dock = DockStyle.Fill;
            listAddresses.View = View.Details;
            listAddresses.FullRowSelect = true;
            listAddresses.HideSelection = false;
            listAddresses.Columns.Add(ResourceHelper.GetString("strAddressCompany"), 120);
            listAddresses.Columns.Add(ResourceHelper.GetString("strAddressName"), 120);
            listAddresses.Columns.Add(ResourceHelper.GetString("strAddressPostalCode"), 60);
            listAddresses.Columns.Add(ResourceHelper.GetString("strAddressTown"), 100);
            listAddresses.Columns.Add(ResourceHelper.GetString("strAddressPhone"), 90);
            listAddresses.Columns.Add(ResourceHelper.GetString("strAddressEMail"), 120);
            Controls.Add(listAddresses);
        }

        /// <summary>
        /// Replaces the shown addresses with the given list.
        /// </summary>
        public void FillList(List<AddressData> addresses)
        {
            listAddresses.BeginUpdate();
            listAddresses.Items.Clear();
            if (addresses != null)
            {
                foreach (AddressData data in addresses)
                {
                    string name = string.IsNullOrEmpty(data.FirstName) ? data.Name : data.Name + ", " + data.FirstName;
                    ListViewItem item = new ListViewItem(new[] { data.Company, name, data.PostalCode, data.Town, data.Phone, data.EMail });
                    item.Tag = data;
                    listAddresses.Items.Add(item);
                }
            }
            listAddresses.EndUpdate();
        }

        /// <summary>
        /// Sorts the rows by company: ascending first, each further call turns the order round.
        /// </summary>
        public void Sort()
        {
            sortOrder = sortOrder == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending;
            listAddresses.Sorting = sortOrder;
            listAddresses.Sort();
        }
    }
}
