/*
 * A drop-down of roof section types in which each entry gets a localized name and an icon, both
 * looked up from resources by the type's enum name. The type itself is stored as the entry's tag,
 * and FindIndex maps a type back to its list position.
 */
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.RoofConstruction
{
    public class RoofSectionTypeComboBox : ImageComboBox
    {
        public RoofSectionTypeComboBox()
            : base()
        {
        }

        /// <summary>
        /// Default list of six types, shown in this fixed order.
        /// </summary>
        public void InitializeContent()
        {
            base.Items.Clear();
            InitializeContent( new RoofSectionType[] { 
                RoofSectionType.Roof, RoofSectionType.Flat, 
                RoofSectionType.MonoPitch, RoofSectionType.MonoPitchReverse,
                RoofSectionType.Gable, RoofSectionType.GableShed } );
        }

        public void InitializeContent(RoofSectionType[] strs)
        {
            base.Items.Clear();
            for (int i = 0; i < strs.Length; i++)
            {

                // Resource keys are the enum name with a prefix, e.g. Gable looks up
                // "strRoofSectionGable" and "imgRoofSectionGable".
                string descr = strs[i].ToString();
                descr = ResourceHelper.GetString("strRoofSection" + descr);
                Bitmap icon = ResourceHelper.LoadBitmap("imgRoofSection" + strs[i].ToString());
                base.Items.Add(new ImageComboBoxItem(descr, icon, strs[i]));
            }
        }

        /// <summary>
        /// Returns the position of the first entry tagged with typ. It returns 0 when no entry
        /// matches, the list is empty, or an entry is not an ImageComboBoxItem with a
        /// RoofSectionType tag (the cast throws and is caught).
        /// </summary>
        public int FindIndex(RoofSectionType typ)
        {
            try
            {
                int cnt = 0;
                foreach (ImageComboBoxItem itm in base.Items)
                {
                    if ((RoofSectionType)itm.Tag == typ)
                    {
                        return cnt;
                    }
                    cnt++;
                }
                return 0;
            }
            catch
            {
                return 0;
            }
        }
    }
}
