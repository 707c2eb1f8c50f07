/*
 * Resolves project address placeholders in text. GetValue fetches the owner, planner and site
 * address records from the document passed in the arguments, then matches the variable's internal
 * key against a fixed set of placeholder strings and returns the matching field. Unknown keys, and
 * known keys whose address record is missing, fall back to the base TextVariable value.
 */
using Torvolio.CaltaRa;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Text;

namespace Torvolio.CaltaRa
{
    /// <summary>
    /// Text variable for the project owner, planner and site address data.
    /// </summary>
    class AECTextVariable : TextVariable
    {
        public AECTextVariable(string key, string name)
            : base(key, name)
        {
        }

        #region TextVariable implementation

        /// <summary>
        /// The records are looked up on every call, so edits to the document's address data show up
        /// the next time the text is evaluated.
        /// </summary>
        public override string GetValue(TextVariableArgs args)
        {
            #region get variables

            ProjectOwnerAdressData projectOwnerAddress = null;
            ProjectPlannerAdressData projectPlannerAddress = null;
            ProjectSiteAdressData projectSiteAddress = null;

            // Only CoreTextVariableArgs carry a document; any other args, or a null document,
            // leave all three records null, so every key falls through to the base value.
            CoreTextVariableArgs textVariableArgs = args as CoreTextVariableArgs;
            if (textVariableArgs != null && textVariableArgs.Document != null)
            {
                // Each record is fetched by its exact type from the document's data objects; a
                // missing one stays null.
                projectOwnerAddress = textVariableArgs.Document.DataObjects.GetTypedObject(typeof(ProjectOwnerAdressData)) as ProjectOwnerAdressData;
                projectPlannerAddress = textVariableArgs.Document.DataObjects.GetTypedObject(typeof(ProjectPlannerAdressData)) as ProjectPlannerAdressData;
                projectSiteAddress = textVariableArgs.Document.DataObjects.GetTypedObject(typeof(ProjectSiteAdressData)) as ProjectSiteAdressData;

            }
            #endregion

            #region construct Variables

            // string.Compare without options compares culture-sensitively and case-sensitively, so
            // a key that differs only in letter case matches none of these branches.
            if (string.Compare(internalKey, "[$ProjectSiteTitle]") == 0)
            {
                // A known key with no site record drops out of the chain to base.GetValue instead
                // of returning null.
                if (projectSiteAddress != null)
                {
                    return projectSiteAddress.Title;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectSiteName]") == 0)
            {
                if (projectSiteAddress != null)
                {
                    return projectSiteAddress.Name;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectSiteStreet1]") == 0)
            {
                if (projectSiteAddress != null)
                {
                    return projectSiteAddress.Street1;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectSiteStreet2]") == 0)
            {
                if (projectSiteAddress != null)
                {
                    return projectSiteAddress.Street2;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectSiteTown]") == 0)
            {
                if (projectSiteAddress != null)
                {
                    // Town keys join postal code and town with one space, e.g. PostalCode "1010"
                    // and Town "Centerville" give "1010 Centerville"; the TownOnly and PostalCode
                    // keys return each part alone.
                    return projectSiteAddress.PostalCode + ' ' + projectSiteAddress.Town;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectSiteTownOnly]") == 0)
            {
                if (projectSiteAddress != null)
                {
                    return projectSiteAddress.Town;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectSitePostalCode]") == 0)
            {
                if (projectSiteAddress != null)
                {
                    return projectSiteAddress.PostalCode;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectSiteRemarks]") == 0)
            {
                if (projectSiteAddress != null)
                {
                    return projectSiteAddress.Remarks;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectPlannerTitle]") == 0)
            {
                if (projectPlannerAddress != null)
                {
                    return projectPlannerAddress.Title;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectPlannerName]") == 0)
            {
                if (projectPlannerAddress != null)
                {
                    return projectPlannerAddress.Name;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectPlannerStreet1]") == 0)
            {
                if (projectPlannerAddress != null)
                {
                    return projectPlannerAddress.Street1;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectPlannerStreet2]") == 0)
            {
                if (projectPlannerAddress != null)
                {
                    return projectPlannerAddress.Street2;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectPlannerTown]") == 0)
            {
                if (projectPlannerAddress != null)
                {
                    // Same format as the site town: postal code, space, town.
                    return projectPlannerAddress.PostalCode + ' ' + projectPlannerAddress.Town;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectPlannerTownOnly]") == 0)
            {
                if (projectPlannerAddress != null)
                {
                    return projectPlannerAddress.Town;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectPlannerPostalCode]") == 0 || string.Compare(internalKey, "[$ProjectPlannerPostaLCode]") == 0)
            {
                if (projectPlannerAddress != null)
                {
                    // Both spellings of the planner postal code key, with lowercase or uppercase
                    // L, reach this return, so templates using either resolve to the same field.
                    return projectPlannerAddress.PostalCode;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectPlannerRemarks]") == 0)
            {
                if (projectPlannerAddress != null)
                {
                    return projectPlannerAddress.Remarks;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectOwnerTitle]") == 0)
            {
                // When a record is present, its field is returned as is, even if that field is
                // null or empty; the base value is not consulted.
                if (projectOwnerAddress != null)
                {
                    return projectOwnerAddress.Title;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectOwnerName]") == 0)
            {
                if (projectOwnerAddress != null)
                {
                    return projectOwnerAddress.Name;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectOwnerStreet1]") == 0)
            {
                if (projectOwnerAddress != null)
                {
                    return projectOwnerAddress.Street1;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectOwnerStreet2]") == 0)
            {
                if (projectOwnerAddress != null)
                {
                    return projectOwnerAddress.Street2;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectOwnerTown]") == 0)
            {
                if (projectOwnerAddress != null)
                {
                    // The char joins the strings by concatenation, and a null postal code or town
                    // just leaves that part empty, e.g. a null postal code gives " Centerville".
                    return projectOwnerAddress.PostalCode + ' ' + projectOwnerAddress.Town;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectOwnerTownOnly]") == 0)
            {
                if (projectOwnerAddress != null)
                {
                    return projectOwnerAddress.Town;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectOwnerPostalCode]") == 0)
            {
                if (projectOwnerAddress != null)
                {
                    return projectOwnerAddress.PostalCode;
                }
            }
            else if (string.Compare(internalKey, "[$ProjectOwnerRemarks]") == 0)
            {
                if (projectOwnerAddress != null)
                {
                    return projectOwnerAddress.Remarks;
                }
            }

            #endregion
            // Reached for unknown keys and for known keys whose record is missing; the base
            // implementation then decides the value.
            return base.GetValue(args);

        }
        #endregion
    }
}
