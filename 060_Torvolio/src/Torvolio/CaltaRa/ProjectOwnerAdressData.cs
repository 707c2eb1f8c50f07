using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// Address data of the project owner.
	/// </summary>
	[Serializable]
	public class ProjectOwnerAdressData : ProjectAdressData
	{
		#region Private fields

		private string customerNumber;
		private double discount;
		#endregion

		#region Construction

		/// <summary>
		/// Initializes a new instance of the ProjectOwnerAdressData class.
		/// </summary>
		public ProjectOwnerAdressData() : base()
		{
		}

		/// <summary>
		/// Initializes a new instance of the ProjectOwnerAdressData class.
		/// </summary>
		/// <param name="source">A reference to the source object.</param>
		/// <exception cref="BaseArgumentNullException"><b>BaseArgumentNullException</b>
		/// The exception that is thrown when the source argument is a <i>null</i>-reference.</exception>
		public ProjectOwnerAdressData(ProjectOwnerAdressData source) : base(source)
		{
			source.AssignTo(this);
		}

		/// <summary>
		/// Constructor supporting deserialization.
		/// </summary>
		/// <param name="info">The serialization information object.</param>
		/// <param name="context">The streaming context object.</param>
		protected ProjectOwnerAdressData(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Data saved without the customer number and discount keeps both at their defaults.
			try
			{
				customerNumber	= info.GetString("CustomerNumber");
				discount		= info.GetDouble("Discount");
			}
			catch (SerializationException)
			{
			}
		}

		#endregion

        #region Public methods

        /// <summary>
        /// Adds the dialog pages to the specified queue.
        /// </summary>
        /// <param name="args">The arguments object with the page queue.</param>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            if (args == null)
                return false;

            // Each call creates a new page bound to this instance, so edits on the page go
            // straight into this object.
            ProjectAdressDataPage page = new ProjectAdressDataPage();
            page.SetDataReference(this);
            page.ListImage = ResourceHelper.LoadBitmap("imgProjectOwner32");
            page.TreeImage = ResourceHelper.LoadBitmap("imgProjectOwner16");
            page.Text = ResourceHelper.GetString("strProjectOwner");

            // Pages are nested under the parent node when one is given, otherwise added at the top
            // level of the container.
            CyPageNodeCollection parentNodes = null;
            if (args.ParentPageNode != null)
                parentNodes = args.ParentPageNode.PageNodes;
            else
                parentNodes = args.PageContainer.PageNodes;

            parentNodes.Add(page);

            return true;
        }

        /// <summary>
        /// Copies the values of this object to a desired destination.
        /// </summary>
        /// <param name="destination">The destination object.</param>
        ///<exception cref="BaseArgumentNullException"><b>BaseArgumentNullException</b>
        /// The exception that is thrown when the destination argument is a <i>null</i>-reference.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            // The base copies the address fields first; owner-specific fields are copied only when
            // the destination is also an owner.
            base.CopyValuesTo(destination);

            ProjectOwnerAdressData data = destination as ProjectOwnerAdressData;
            if (data == null)
                return;

            // This calls the private owner helper, which copies only the customer number and
            // discount.
            this.AssignTo(data);
        }

		/// <summary>
		/// Returns a fresh copy of this object.
		/// </summary>
		/// <returns>A fresh copy of the object.</returns>
		public override object Clone()
		{
			return new ProjectOwnerAdressData(this);
		}

		/// <summary>
		/// Writes the address and the owner's customer number and discount.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("CustomerNumber", customerNumber);
			info.AddValue("Discount", discount);
		}

		#endregion

		#region Private methods

		/// <summary>
		/// Copies the owner's own fields, the customer number and discount.
		/// </summary>
		private void AssignTo(ProjectOwnerAdressData destination)
		{
			destination.customerNumber	= customerNumber;
			destination.discount		= discount;
		}

		#endregion
		
		#region Public properties

		/// <summary>
		/// Gets and sets the project owner customer number.
		/// </summary>
		public string CustomerNumber
		{
			get { return customerNumber; }
			set { customerNumber = value; }
		}

		/// <summary>
		/// Gets and sets the project owner discount in percent.
		/// </summary>
		public double Discount
		{
			get { return discount; }
			set { discount = value; }
		}

		#endregion
	}
}
