namespace Torvolio.PrilaZo.IO
{
    using System.Collections;
    using System.Collections.Generic;

    /// <summary>
    /// The catalog categories of files (<see cref="IOManager.IOCategories"/>), found by their
    /// category ID (an enum value such as <see cref="FileTypeCategoryType.Backgrounds"/>).
    /// </summary>
    public class FileTypeCategoryCollection : IEnumerable<IFileTypeCategory>
    {
        /// <summary>Gets the category with the ID passed, or null.</summary>
        public IFileTypeCategory this[object categoryID]
        {
            get { return this.items.Find(item => Equals(item.CategoryID, categoryID)); }
        }

        /// <summary>Gets the category whose ID has the number passed, or null.</summary>
        public IFileTypeCategory this[int categoryID]
        {
            get { return this.items.Find(item => item.CategoryID is System.Enum && System.Convert.ToInt32(item.CategoryID) == categoryID); }
        }

        public int Count
        {
            get { return this.items.Count; }
        }

        /// <summary>Adds a category and returns its position.</summary>
        public int Add(IFileTypeCategory category)
        {
            if (category == null)
            {
                throw new BaseArgumentNullException("category");
            }

            this.items.Add(category);
            return this.items.Count - 1;
        }

        public bool Contains(IFileTypeCategory category)
        {
            return this.items.Contains(category);
        }

        public IEnumerator<IFileTypeCategory> GetEnumerator()
        {
            return this.items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.items.GetEnumerator();
        }

        private readonly List<IFileTypeCategory> items = new List<IFileTypeCategory>();
    }
}
