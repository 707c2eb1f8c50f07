using System.Collections;

using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Event arguments for <see cref="CyDialog.AppliedData"/> events.
	/// </summary>
	public class AppliedDataEventArgs : System.EventArgs
	{
		#region private members

		/// <summary>
		/// Exactly one of mDataObjects and mData is set, chosen by the constructor; the other stays
		/// null, so handlers must check both.
		/// </summary>
		private IList mDataObjects;
		private CyDialogData mData;
		private CyDialogChangeEventArgs mEventArgs;

		#endregion

		#region constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="AppliedDataEventArgs"/> class.
		/// </summary>
		/// <param name="dataObjects">Data objects used to apply the data.</param>
		/// <param name="eventArgs">Event arguments associated to data change.</param>
		public AppliedDataEventArgs( IList dataObjects, CyDialogChangeEventArgs eventArgs )
		{
			// The list is stored as passed, not copied, so later changes by the caller show
			// through DataObjects, and a null list is accepted.
			mDataObjects = dataObjects;
			mData        = null;
			mEventArgs   = eventArgs;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AppliedDataEventArgs"/> class.
		/// </summary>
		/// <param name="data">Data object used to apply the data.</param>
		/// <param name="eventArgs">Event arguments associated to data change.</param>
		public AppliedDataEventArgs( CyDialogData data, CyDialogChangeEventArgs eventArgs )
		{
			// Clearing the list marks this instance as the single-object form; Data is then the
			// only data source.
			mDataObjects = null;
			mData        = data;
			mEventArgs   = eventArgs;
		}

		#endregion

		#region public methods

		/// <summary>
		/// Data objects used to apply the data.
		/// </summary>
		public IList DataObjects
		{
			get { return mDataObjects; }
		}

		/// <summary>
		/// Data object used to apply the data.
		/// </summary>
		public CyDialogData Data
		{
			get { return mData; }
		}

		/// <summary>
		/// Event arguments associated to data change.
		/// </summary>
		public CyDialogChangeEventArgs EventArgs
		{
			// Both constructors store these change details as passed, whichever data form is used.
			get { return mEventArgs; }
		}

		#endregion
	}
}
