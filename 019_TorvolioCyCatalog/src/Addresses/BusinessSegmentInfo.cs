using System;
using System.Collections.Generic;
using System.Linq;

namespace Torvolio.CyCatalog.Addresses
{
    /// <summary>
    /// An occupation group of the address catalog: its ID in OccupationGroups.xml, the names of
    /// its occupations and the categories and main categories it belongs to.
    /// </summary>
    public class BusinessSegmentInfo
    {
        private string id = string.Empty;
        private List<string> names = new List<string>();
        private List<string> categories = new List<string>();
        private List<string> mainCategories = new List<string>();
        private List<string> furtherEducation = new List<string>();

        /// <summary>
        /// An empty segment, used by addresses and filters that name no occupation group yet.
        /// </summary>
        public BusinessSegmentInfo()
        {
        }

        /// <summary>
        /// A new occupation group with a single name.
        /// </summary>
        public BusinessSegmentInfo(string name, string id)
        {
            names.Add(name);
            this.id = id;
        }

        /// <summary>
        /// An occupation group read from the database with the names of its occupations.
        /// </summary>
        public BusinessSegmentInfo(List<string> names, string id)
        {
            this.names = names ?? new List<string>();
            this.id = id;
        }

        /// <summary>
        /// ID of the occupation group
        /// </summary>
        public string ID
        {
            get => id;
            set => id = value;
        }

        /// <summary>
        /// Name of the occupation group: its first occupation name, empty if it has none.
        /// </summary>
        public string Name => names.Count > 0 ? names[0] : string.Empty;

        /// <summary>
        /// Names of the occupations of this group
        /// </summary>
        public List<string> Names
        {
            get => names;
            set => names = value;
        }

        /// <summary>
        /// Categories of this group
        /// </summary>
        public List<string> Categories
        {
            get => categories;
            set => categories = value;
        }

        /// <summary>
        /// Main categories of this group
        /// </summary>
        public List<string> MainCategories
        {
            get => mainCategories;
            set => mainCategories = value;
        }

        /// <summary>
        /// Further education entries, stored as plain text
        /// </summary>
        public List<string> FurtherEducation
        {
            get => furtherEducation;
            set => furtherEducation = value;
        }

        /// <summary>
        /// Two segments are equal when ID and all lists hold the same values in the same order.
        /// </summary>
        public override bool Equals(object obj)
        {
            BusinessSegmentInfo other = obj as BusinessSegmentInfo;
            if (other == null)
                return false;
            return id == other.id && names.SequenceEqual(other.names) && categories.SequenceEqual(other.categories) &&
                   mainCategories.SequenceEqual(other.mainCategories) && furtherEducation.SequenceEqual(other.furtherEducation);
        }

        public override int GetHashCode()
        {
            return (id ?? string.Empty).GetHashCode() ^ names.Count ^ (categories.Count << 8) ^ (mainCategories.Count << 16);
        }
    }
}
