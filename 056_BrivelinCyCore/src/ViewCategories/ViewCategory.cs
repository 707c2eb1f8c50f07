using System;
using System.Collections.Generic;

namespace Torvolio.CyCore.ViewCategories
{
	/// <summary>
	/// A named group of a document's views (<see cref="Document.ViewCategories"/>): the document
	/// viewer shows the views whose guids the category lists under the category's node.
	/// </summary>
	[Serializable]
	public class ViewCategory
	{
		private string viewCategoryName;
		private readonly Guid viewCategoryGuid;
		private readonly List<Guid> viewGuidList = new List<Guid>();

		public ViewCategory(string viewCategoryName)
		{
			this.viewCategoryName = viewCategoryName;
			this.viewCategoryGuid = Guid.NewGuid();
		}

		public string ViewCategoryName
		{
			get { return this.viewCategoryName; }
			set { this.viewCategoryName = value; }
		}

		public Guid ViewCategoryGuid
		{
			get { return this.viewCategoryGuid; }
		}

		/// <summary>
		/// The <see cref="IView.ViewGuid"/>s of the views in this category, in their order.
		/// </summary>
		public List<Guid> ViewGuidList
		{
			get { return this.viewGuidList; }
		}

		public override string ToString()
		{
			return this.viewCategoryName;
		}
	}
}
