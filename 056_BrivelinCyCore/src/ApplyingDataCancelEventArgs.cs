using System.Collections;

using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Represents a cancelable request to apply one or more CyDialog data objects.
	/// </summary>
	public class ApplyingDataCancelEventArgs : System.ComponentModel.CancelEventArgs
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
		/// Initializes a new instance of the <see cref="ApplyingDataCancelEventArgs"/> class.
		/// </summary>
		/// <param name="dataObjects">Data objects involved in the operation.</param>
		/// <param name="eventArgs">Event arguments associated to data change.</param>
		public ApplyingDataCancelEventArgs( IList dataObjects, CyDialogChangeEventArgs eventArgs )
		{
			// The list is stored as passed, not copied; Cancel starts false from CancelEventArgs,
			// so applying proceeds unless a handler sets it.
			mDataObjects = dataObjects;
			mData        = null;
			mEventArgs   = eventArgs;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ApplyingDataCancelEventArgs"/> class.
		/// </summary>
		/// <param name="data">Data object involved in the operation.</param>
		/// <param name="eventArgs">Event arguments associated to data change.</param>
		public ApplyingDataCancelEventArgs( CyDialogData data, CyDialogChangeEventArgs eventArgs )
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
		/// Data objects involved in the operation.
		/// </summary>
		public IList DataObjects
		{
			get { return mDataObjects; }
		}

		/// <summary>
		/// Data object involved in the operation.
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
			get { return mEventArgs; }
		}

		#endregion
	}
}
