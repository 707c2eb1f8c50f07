/*
 * A drop-down-only combo box that lists countries as RegionInfo objects, sorted by display name,
 * with the region of the application's current culture preselected. The list comes either from a
 * given set of ISO 3166 codes or from every specific culture known to .NET, with duplicate regions
 * removed. Selection matches on the two-letter ISO region name.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;

using System.Resources;
using System.Globalization;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Controls
{
    public class CountriesCombo : ComboBox
    {
        public CountriesCombo()
        {
            this.DropDownStyle = ComboBoxStyle.DropDownList;
        }


        public void Initialize(List<string> countryIdentifier)
        {
            List<RegionInfo> countries = new List<RegionInfo>();
            foreach (string identifier in countryIdentifier)
            {
                try
                {
                    // The identifier "cy" is skipped, whatever its letter case.
                    if (identifier.ToLower() == "cy")
                    {
                        continue;
                    }

                    RegionInfo info = new RegionInfo(identifier);
                    countries.Add(info);
                }
                catch
                {
                    // An identifier that RegionInfo rejects is logged and skipped, and the rest of
                    // the list is still used.
                    Logging.Log(this, "Wrong ISO 3166 Code");
                }
            }

            SetList(countries);
        }

        public void Initialize()
        {
            List<RegionInfo> countries = new List<RegionInfo>();

            CultureInfo[] cultures = CultureInfo.GetCultures(CultureTypes.AllCultures);
            for (int i = 0; i < cultures.Length; i++)
            {
                // Neutral cultures and the invariant culture (empty name) are skipped.
                if ((!cultures[i].IsNeutralCulture) && (cultures[i].Name != string.Empty))
                {
                    RegionInfo region = new RegionInfo(cultures[i].Name);
                    // Many cultures map to one region, so a region is added only when its GeoId is
                    // not in the list yet.
                    if (countries.Find(c => c.GeoId == region.GeoId) == null)
                        countries.Add(region);
                }
            }

            SetList(countries);
        }

        public void SelectCountry(string twoLetterIsoRegionName)
        {
            foreach (object item in this.Items)
            {
                RegionInfo info = item as RegionInfo;
                if (info != null)
                {
                    // The comparison is exact and case-sensitive. If nothing matches, the current
                    // selection is left as it is.
                    if (info.TwoLetterISORegionName == twoLetterIsoRegionName)
                    {
                        this.SelectedItem = item;
                        return;
                    }
                }
            }
        }

        private void SetList(List<RegionInfo> countries)
        {
            countries.Sort((c1, c2) => c1.DisplayName.CompareTo(c2.DisplayName));

            // The current culture's region is selected after binding. If that region is not in the
            // list, whatever the binding selected stays selected.
            RegionInfo currentRegion = new RegionInfo(Application.CurrentCulture.LCID);
            this.DataSource = countries;
            this.DisplayMember = "DisplayName";
            this.SelectCountry(currentRegion.TwoLetterISORegionName);
        }
    }
}
