using Torvolio.CyCore;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Stores arguments for dealing with AECElements and their neighbouring AECElements.
	/// </summary>
	public class TreeArgs
	{
		/// <summary>Undo settings.</summary>
		private Document.UndoMode undoMode;

		/// <summary>Determines if object is treated as Treeposition.</summary>
		private bool reactive;
		
		/// <summary>Indicates whether this element is dealt with itself.</summary>
		private bool dealThis = true;

		/// <summary>Indicates whether sending events is wanted when sending updates.</summary>
		private bool sendEvents;

		/// <summary>
		/// Initializes a new instance of the <see cref="TreeArgs"/> class.
		/// </summary>
		/// <param name="undoMode">The undo settings.</param>
		/// <param name="reactive">Determines if object is treated as Treeposition.</param>
		/// <param name="dealThis"><c>true</c> if this element will be dealt too.</param>
		/// <param name="sendEvents">Determines if objects are modified or only send events.</param>
		public TreeArgs(Document.UndoMode undoMode, bool reactive, bool dealThis, bool sendEvents)
		{
			// Every flag is fixed at construction, so a TreeArgs instance is immutable once
			// created.
			this.undoMode = undoMode;
			this.reactive = reactive;
			this.dealThis = dealThis;
			this.sendEvents = sendEvents;
		}
		/// <summary>
		/// Gets the undo mode.
		/// </summary>
		/// <value>The undo mode.</value>
		public Document.UndoMode UndoMode 
		{
			get { return undoMode; }
		}

		/// <summary>
		/// Gets a value indicating whether this element will be treated.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if this will be treated; otherwise, <c>false</c>.
		/// </value>
		public bool DealThis 
		{
			get { return dealThis; }
		}

		/// <summary>
		/// Gets a value indicating whether <c>AECElement</c> is as Treeposition.
		/// </summary>
		public bool Reactive 
		{
			get { return reactive; }
		}
		
		/// <summary>
		/// Gets a value indicating whether to send events only.
		/// </summary>
		/// <value><c>true</c> if events are only send; otherwise, <c>false</c>.</value>
		public bool SendEvents
		{
			get { return sendEvents; }
		}

		/// <summary>
		/// Default TreeArgs.
		/// </summary>
		public static readonly TreeArgs defaultTreeArgs = new TreeArgs(Document.UndoMode.UndoImpossible, false, true, false);
	}
}
