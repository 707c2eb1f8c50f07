using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// Address data of the project planner.
	/// </summary>
	[Serializable]
	public class ProjectPlannerAdressData : ProjectAdressData, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region Construction

		/// <summary>
		/// Simple Constructor.
		/// </summary>
		public ProjectPlannerAdressData() : base()
		{
		}

		/// <summary>
		/// An overloaded constructor.
		/// </summary>
		/// <param name="source">A reference to the source object.</param>
		/// <exception cref="BaseArgumentNullException"><b>BaseArgumentNullException</b>
		/// The exception that is thrown when the source argument is a <i>null</i>-reference.</exception>
		public ProjectPlannerAdressData(ProjectPlannerAdressData source) : base(source)
		{
			OfficeLine = source.OfficeLine;
		}

		/// <summary>
		/// A protected constructor needed for deserializing objects.
		/// </summary>
		/// <param name="info">The serialization information object.</param>
		/// <param name="context">The streaming context object.</param>
		protected ProjectPlannerAdressData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		#endregion

		/// <summary>
		/// The planner's office line printed on reports; empty when none is set.
		/// </summary>
		public string OfficeLine { get; set; } = string.Empty;

		#region Public methods

        /// <summary>
        /// Adds the dialog pages to the specified queue.
        /// </summary>
        /// <param name="args">The arguments object with the page queue.</param>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
                return false;

            // Planner pages reuse the shared address page and differ only in their images and
            // caption.
            ProjectAdressDataPage page = new ProjectAdressDataPage();
            page.SetDataReference(this);
            page.ListImage = ResourceHelper.LoadBitmap("imgProjectPlanner32");
            page.TreeImage = ResourceHelper.LoadBitmap("imgProjectPlanner16");
            page.Text = ResourceHelper.GetString("strProjectPlanner");

            // Pages go under the given parent node if there is one, otherwise at the top level of
            // the container.
            CyPageNodeCollection parentNodes = null;
            if (args.ParentPageNode != null)
                parentNodes = args.ParentPageNode.PageNodes;
            else
                parentNodes = args.PageContainer.PageNodes;

            parentNodes.Add(page);

            return true;
        }

		/// <summary>
		/// Returns a fresh copy of this object.
		/// </summary>
		/// <returns>A fresh copy of the object.</returns>
		public override object Clone()
		{
			// Cloning goes through the copy constructor, which copies every address field.
			return new ProjectPlannerAdressData(this);
		}

		#endregion
	}
}
