/*
 * Orders ListView items for a column sort: column 0 by ordinal text, column 1 by parsed date,
 * column 2 by whole-number size. The sign is flipped unless Order is Ascending.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Helpers
{
    internal class QuickSorter : IComparer
    {
        /// <summary>
        /// Compares objects X and Y by Col and SortOrder. Direction will never be SortOrder.None
        /// </summary>
        public int Compare(object x, object y)
        {
            // Stays 0 for any other column, or when either value fails to parse, so such pairs
            // count as equal.
            var c = 0;
            //Compare names
            if (Col == 0)
                c = string.CompareOrdinal(((ListViewItem) x).SubItems[Col].Text,
                    ((ListViewItem) y).SubItems[Col].Text);
            if (Col == 2)
            {
                string filesize1 = ((ListViewItem)x).SubItems[2].Text;
                string filesize2 = ((ListViewItem)y).SubItems[2].Text;

                int i1;
                // Only the "KB" suffix is removed, so "12KB" parses as 12; any other text makes
                // TryParse fail.
                var success1 = int.TryParse(filesize1.Replace("KB", string.Empty), out i1);
                int i2;
                var success2 = int.TryParse(filesize2.Replace("KB", string.Empty), out i2);

                if (success1 && success2)
                {
                    if (i1 > i2)
                        c = 1;
                    else
                    {
                        c = i2 == i1 ? 0 : -1;
                    }
                }
            }

            if (Col == 1)
            {
                string filedate1 = ((ListViewItem) x).SubItems[1].Text;
                string filedate2 = ((ListViewItem) y).SubItems[1].Text;
                DateTime d1;
                // TryParse reads the text with the current culture's date formats.
                var success1 = DateTime.TryParse(filedate1, out d1);
                DateTime d2;
                var success2 = DateTime.TryParse(filedate2, out d2);
                if (success1 && success2)
                {
                    c = DateTime.Compare(d1, d2);
                }
            }

            if (Order == SortOrder.Ascending)
                return c;
            // Any Order other than Ascending reverses the comparison.
            return -c;
        }

        internal int Col { get; set; }
        internal SortOrder Order { get; set; }
    }
}
