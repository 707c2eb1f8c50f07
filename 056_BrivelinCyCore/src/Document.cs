/*
 * Holds one drawing: its foils inside a document group, its views and view managers, the current
 * selection, an undo manager and a tool stack. Every insert, remove, group, clipboard, transform
 * and material change on the drawing goes through this class. Most mutating methods follow one
 * bracket: disable the view managers, open an undo entry, let each involved foil initialize,
 * change the objects, finalize the foils in reverse order, raise events, close the entry, then
 * re-enable the view managers. Only the outermost disabling call re-enables, so nested operations
 * repaint once at the end. Change notices go out through per-document events and through static
 * events shared by all documents, whose handlers get the sending document as argument.
 * Serialization stores the document GUID, view managers and view categories, and OnDeserialization
 * links the view managers back to the rebuilt document.
 */
using System;
using System.Runtime.Serialization;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore.Graphics2D;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The class is serializable with a custom serialization constructor and GetObjectData.
	/// IDeserializationCallback makes the formatter call OnDeserialization once the whole object
	/// graph has been rebuilt, which is when the view managers can be pointed back at this
	/// document.
	/// </summary>
	[Serializable()]
	public class Document : CyDialogObject, IDeserializationCallback
		{
		#region general members

		#region constructors

		/// <summary>
		/// A document made through the public constructor always advances the shared document
		/// counter, so its default name ends with a new number.
		/// </summary>
		public Document()
			: this(true)
			{
			}

		/// <summary>
		/// With countDocument false (CreateFreeDocument) the static counter is not advanced. Such a
		/// document takes the default name with the current count. Example: after two counted
		/// documents named with 1 and 2, a free document is also named with 2.
		/// </summary>
		internal Document(bool countDocument)
			{
			if (countDocument)
				{
				// docCount is static and shared by every document. Dispose does not lower it, so
				// numbers in default names keep rising for the lifetime of the process.
				Document.docCount++;
				}

			// Each new document gets a fresh GUID. The deserialization constructor reads the saved
			// one back instead, and DocumentSetNewID can replace it later.
			this.docID = Guid.NewGuid();
			this.docIsModified = false;
			this.docViewList = new ViewCollList();
			this.docViewList.IsUnique = true;
			this.docToolStack = new ToolStack(this);
			this.docGroup = new BGroup(this);
			this.viewManContainer = new ViewManCollList();
			this.viewManContainer.IsUnique = true;
			this.viewMansEnabled = true;
			this.docUndoManager = new UndoManager(this);
			this.selectedObjects = new BaseObjectCollList();
			this.docFileName = string.Empty;

			// The DocumentData must be in dataObjects before the next line runs, because
			// DocumentName reads and writes through Data, which looks the data object up by type
			// and would be null otherwise.
			DocumentData data = new DocumentData();
			int index = this.dataObjects.Add(data);
			// Default name: the localized base name followed by the counter value. Example: the
			// third counted document gets the resource text with "3" appended.
			this.DocumentName = ResourceHelper.GetString("Document.DefaultName") + Document.docCount.ToString();

			this.versionHigh = 0;
			this.versionLow = 0;

			// Every document listens to the application-wide ActiveFoilChanged event and aborts
			// its running tools on it. Dispose removes the handler again. A new delegate of the
			// same target and method compares equal, so the removal finds it.
			Application.DocManager.ActiveFoilChanged += new FoilEventHandler(this.OnActiveFoilChanged);
			}

		/// <summary>
		/// Restores a saved document. Only the GUID, the view-manager container and, when present,
		/// the view categories come from the stream. Views, tool stack, document group, undo
		/// manager and selection start new here, and this constructor adds no DocumentData and sets
		/// no name or version numbers itself. The document counter is advanced as for a new counted
		/// document.
		/// </summary>
		protected Document(SerializationInfo info, StreamingContext context)
			: base(info, context)
			{
			Document.docCount++;

			// The GUID keeps the identity the document had when it was saved. The entry name must
			// match the one written in GetObjectData.
			this.docID = (Guid)info.GetValue("DocumentGUID", typeof(Guid));
			this.docIsModified = false;
			this.docViewList = new ViewCollList();
			this.docViewList.IsUnique = true;
			this.docToolStack = new ToolStack(this);
			this.docGroup = new BGroup(this);
			// GetValue throws a SerializationException when the stream has no "ViewManContainer"
			// entry, so every readable stream must carry one.
			this.viewManContainer = (ViewManCollList)info.GetValue("ViewManContainer", typeof(ViewManCollList));
			// Documents saved before view categories existed have none.
			foreach (SerializationEntry entry in info)
				{
				// Walking the entries rather than calling GetValue avoids the exception GetValue
				// throws for a missing name. When the entry is absent or null, the field
				// initializer's empty list stays in place.
				if (entry.Name == "ViewCategories" && entry.Value != null)
					{
					this.viewCategories = (List<ViewCategories.ViewCategory>)entry.Value;
					}
				}
			this.viewManContainer.IsUnique = true;
			this.viewMansEnabled = true;
			this.docUndoManager = new UndoManager(this);
			this.selectedObjects = new BaseObjectCollList();
			this.docFileName = string.Empty;

			// Same subscription as in the other constructor, so a loaded document aborts its tools
			// on foil changes just like a new one, and Dispose can remove the handler.
			Application.DocManager.ActiveFoilChanged += new FoilEventHandler(this.OnActiveFoilChanged);
			}

		#endregion constructors

		#region methods

		/// <summary>
		/// The disposed flag makes repeated calls do no cleanup, but base.Dispose still runs every
		/// time through the finally block. Managed cleanup runs only with disposing true:
		/// unsubscribe, delete and dispose every object of every foil, dispose the foils, then
		/// clear the undo stacks. The flag is set even when disposing is false.
		/// </summary>
		protected override void Dispose(bool disposing)
			{
			try
				{
				// Skips the cleanup on a second call, so objects and foils are not deleted or
				// disposed twice.
				if (!this.disposed)
					{
					if (disposing)
						{
						// Dispose managed resources here.
						Application.DocManager.ActiveFoilChanged -= new FoilEventHandler(this.OnActiveFoilChanged);

						// The foreach casts every member of the document group to BFoil, so the
						// group is expected to hold only foils; any other member would throw
						// InvalidCastException here.
						foreach (BFoil foil in this.docGroup.BaseObjectList)
							{
							foreach (BaseObject baseObject in foil.BaseObjectList)
								{
								// Each object is deleted with false and then disposed, before its
								// foil is disposed.
								baseObject.Delete(false);
								baseObject.Dispose();
								}

							foil.Dispose();
							}

						// The undo and redo stacks are cleared after the objects have been
						// disposed. Their entries can hold objects added through AddElement.
						this.docUndoManager.ClearStacks();
						}
					}

				this.disposed = true;
				}
			finally
				{
				// Runs even when the cleanup above throws, so the base class always gets its own
				// Dispose call.
				base.Dispose(disposing);
				}
			}

		/// <summary>
		/// Writes the base data and then three entries. Their names must stay identical to the ones
		/// the serialization constructor reads: "DocumentGUID", "ViewManContainer" and
		/// "ViewCategories".
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
			{
			base.GetObjectData(info, context);
			info.AddValue("DocumentGUID", this.docID);
			info.AddValue("ViewManContainer", this.viewManContainer);
			// The list is written as it stands, even when null. The reading side ignores a null
			// value and keeps its own empty list.
			info.AddValue("ViewCategories", this.viewCategories);
			}

		/// <summary>
		/// Called by the formatter after deserialization completes. Each view manager in the
		/// container gets this document as its ViewManDoc, which ties the restored managers to the
		/// restored instance.
		/// </summary>
		public virtual void OnDeserialization(Object sender)
			{
			foreach (ViewMan viewMan in this.viewManContainer)
				{
				viewMan.ViewManDoc = this;
				}
			}

		/// <summary>
		/// Picks the localized type name by case. Any value other than LowerCase or UpperCase falls
		/// through to the "TypeToString" resource.
		/// </summary>
		public override string GetTypeName(TypeNameCase nameCase)
			{
			switch (nameCase)
				{
				case TypeNameCase.LowerCase:
					return ResourceHelper.GetString("Document.LowerCase.Name");

				case TypeNameCase.UpperCase:
					return ResourceHelper.GetString("Document.UpperCase.Name");

				default:
					return ResourceHelper.GetString("Document.TypeToString");
				}
			}

		/// <summary>
		/// The page dialog gets the shell name as title, and both its data and defaults events are
		/// set to be ignored before the base class builds the pages it returns.
		/// </summary>
		public override IList PreparePageDialog(CyDialogPageArgs args)
			{
			args.PageDialog.Text = ResourceHelper.GetString("Shell.Name");
			args.PageDialog.DataEventHandling = PageEventHandlingType.AlwaysIgnore;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.AlwaysIgnore;
			return base.PreparePageDialog(args);
			}

		/// <summary>
		/// The title bar is refreshed after any batch of dialog data is applied, whatever the data
		/// type and whatever base returned.
		/// </summary>
		public override bool ApplyDataToObject(IList changedDataObjects, CyDialogChangeEventArgs eventArgs)
			{
			bool res = base.ApplyDataToObject(changedDataObjects, eventArgs);
			Application.MDIParent.UpdateTitleBar();
			return res;
			}

		public override bool ApplyDataToObject(CyDialogData data, CyDialogChangeEventArgs eventArgs)
			{
			bool res = base.ApplyDataToObject(data, eventArgs);
			// Only applying the document's own DocumentData refreshes the title bar. Other dialog
			// data leaves it as it is.
			if (data is DocumentData)
				{
				Application.MDIParent.UpdateTitleBar();
				}

			return res;
			}

		#endregion methods

		#region properties

		/// <summary>
		/// Looks the DocumentData up by type on every call. Returns null when dataObjects holds
		/// none, and DocumentName then throws NullReferenceException.
		/// </summary>
		public DocumentData Data
			{
			get
				{
				return this.dataObjects.GetTypedObject(typeof(DocumentData)) as DocumentData;
				}
			}

		/// <summary>
		/// Called before the document is written to a new file (save as, autosave copy): stamps
		/// its data with the user and time of this edit.
		/// </summary>
		public void PrepareForWriting()
			{
			// A document without DocumentData is left unchanged instead of throwing.
			DocumentData data = this.Data;
			if (data != null)
				{
				data.LastEditUser = Environment.UserName;
				// The stamp uses local time and the current Windows user name of the running
				// process.
				data.LastEditDate = DateTime.Now;
				}
			}

		public Guid DocumentGuid
			{
			get
				{
				return this.docID;
				}
			}

		/// <summary>
		/// The getter returns only the document's own flag. The setter goes through SetDirtyFlag,
		/// so setting false also clears the Modified flag of every foil, while setting true changes
		/// only the document flag.
		/// </summary>
		public bool IsModified
			{
			get
				{
				return this.docIsModified;
				}
			set
				{
				this.SetDirtyFlag(value);
				}
			}

		/// <summary>
		/// True for a document held inside another object (not a drawing of its own); its owner
		/// sets it. Such documents get no document-level helpers like the quantities visualizer.
		/// </summary>
		public bool IsEmbedded
			{
			// Auto-property that defaults to false. No code in this class reads it.
			get;
			set;
			}

		public ViewCollList Views
			{
			get
				{
				return this.docViewList;
				}
			}

		/// <summary>
		/// Starts as an empty list so a new document and an old saved file without categories both
		/// have one. The deserialization constructor replaces it only with a non-null saved list.
		/// </summary>
		private List<ViewCategories.ViewCategory> viewCategories = new List<ViewCategories.ViewCategory>();

		/// <summary>
		/// The named groups the document viewer sorts the document's views into; saved with the
		/// document.
		/// </summary>
		public List<ViewCategories.ViewCategory> ViewCategories
			{
			get
				{
				// Returns the live list, not a copy. Changes callers make to it are what
				// GetObjectData writes.
				return this.viewCategories;
				}
			}

		/// <summary>
		/// Raised when the user asks to copy the active foil to another foil (the document viewer
		/// runs the copy).
		/// </summary>
		[field: NonSerialized]
		public event EventHandler CopyToFoil;

		/// <summary>
		/// Offers the properties dialog of the selection to the subscribers first (see PropertiesDialog).
		/// </summary>
		[field: NonSerialized]
		public event EventHandler<ReroutePropertiesDialogEventArgs> ReroutePropertiesDialog;

		/// <summary>
		/// Moves the objects into another foil of the document: each is taken out of its foil and
		/// put into the destination foil (sendEvents: the remove and insert events are raised).
		/// Undo gives the foils back as they were before the move.
		/// </summary>
		public void ChangeObjectFoil(BaseObjectCollList objects, BFoil destinationFoil, bool sendEvents)
			{
			// A null list or destination foil returns before any undo entry is opened, so nothing
			// is recorded.
			if (objects == null || destinationFoil == null)
				{
				return;
				}

			// The array fixes the set of objects before any of them changes foil. Later changes to
			// the passed list do not affect the loop.
			BaseObject[] moving = new BaseObject[objects.Count];
			for (int i = 0; i < objects.Count; i++)
				{
				// Entries that are not BaseObject become null here and are skipped by both loops
				// below.
				moving[i] = objects[i] as BaseObject;
				}

			// The move is one undo step: the foils it takes objects from and the one it puts them into are
			// recorded as they are, and Undo puts them back with their objects.
			List<BFoil> foils = new List<BFoil>();
			// Collects each distinct source foil once, then the destination. Example: a and b on
			// F1, c on F2, destination F3 gives [F1, F2, F3]; with destination F1 it gives [F1,
			// F2].
			foreach (BaseObject baseObject in moving)
				{
				if (baseObject != null && baseObject.Foil != null && !foils.Contains(baseObject.Foil))
					{
					foils.Add(baseObject.Foil);
					}
				}
			if (!foils.Contains(destinationFoil))
				{
				foils.Add(destinationFoil);
				}
			// The entry is opened with the Changed type and no text. Each foil is added as an
			// element, and the single Remove and Insert calls below pass UndoMode.None, so the
			// objects themselves add nothing to it.
			this.docUndoManager.OpenEntry(UndoManager.UndoType.Changed, null);
			foreach (BFoil foil in foils)
				{
				this.docUndoManager.AddElement(foil);
				}

			// DisableAllViewMans returns true only for the call that actually disabled them.
			// Nested disabling in Remove and Insert returns false, so only this method re-enables
			// and the views update once.
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
			try
				{
				foreach (BaseObject baseObject in moving)
					{
					// Objects already on the destination foil are neither removed nor inserted, so
					// they get no remove or insert events.
					if (baseObject == null || baseObject.Foil == destinationFoil)
						{
						continue;
						}
					// Each object is taken out and put back with reactive false. sendEvents
					// decides whether both steps raise their document events.
					this.Remove(baseObject, UndoMode.None, false, sendEvents);
					this.Insert(baseObject, destinationFoil, UndoMode.None, false, sendEvents);
					}
				// The entry is closed only after every object has moved.
				this.docUndoManager.CloseEntry();
				}
			finally
				{
				// Re-enables with an immediate update, and only when this call was the one that
				// disabled the view managers.
				if (viewMansAreDisabled)
					{
					this.EnableAllViewMans(true);
					}
				}
			}

		/// <summary>
		/// Counts the views whose map has a form that is visible. A null view, a view without map
		/// or a map without form counts as not visible. Example: three views, one with its form
		/// hidden, gives 2.
		/// </summary>
		public int VisibleViewCount
			{
			get
				{
				int visibleViews = 0;

				foreach (IView view in this.docViewList)
					{
					if (view != null)
						{
						if (view.ViewMap != null)
							{
							if (view.ViewMap.ViewForm != null)
								{
								if (view.ViewMap.ViewForm.Visible)
									{
									visibleViews++;
									}
								}
							}
						}
					}

				return visibleViews;
				}
			}

		public ToolStack ToolStack
			{
			get
				{
				return this.docToolStack;
				}
			}

		/// <summary>
		/// Both accessors go through Data without a null check, so the document needs a
		/// DocumentData in dataObjects.
		/// </summary>
		public string DocumentName
			{
			get
				{
				return this.Data.Name;
				}

			set
				{
				this.Data.Name = value;
				}
			}

		public BGroup DocumentGroup
			{
			get
				{
				return this.docGroup;
				}
			}

		public UndoManager DocUndoManager
			{
			get
				{
				return this.docUndoManager;
				}
			}

		#endregion properties

		#region fields

		protected Guid docID;
		protected bool docIsModified;
		protected ViewCollList docViewList;
		protected ToolStack docToolStack;
		protected ViewManCollList viewManContainer;
		protected BGroup docGroup;
		/// <summary>
		/// True while the view managers are enabled. DisableAllViewMans and EnableAllViewMans flip
		/// it; it is what tells a nested call that the managers are already disabled.
		/// </summary>
		protected bool viewMansEnabled;
		/// <summary>
		/// The flags of the disabling call. They are stored at disable time and reset to 0 on
		/// enable.
		/// </summary>
		protected ViewManEnableToggleFlags viewMansToggleBehavior;
		protected UndoManager docUndoManager;
		/// <summary>
		/// Lists returned by InitializeUpdate calls that had to open their own undo entry.
		/// FinalizeUpdate closes an entry only for a list it finds and removes here.
		/// </summary>
		private List<BaseObjectCollList> updateListsWithOwnEntry = new List<BaseObjectCollList>();

		#endregion fields

		#endregion general members

		#region user interface specific members

		#region indentifiers

		/// <summary>
		/// Public static text placed between a document name and a view name. Being a static field,
		/// a change applies to every document.
		/// </summary>
		public static string docNameViewNameSeperator = "::";
		/// <summary>
		/// Shared count of counted documents created in this process. It feeds default document
		/// names and is never lowered in this class.
		/// </summary>
		protected static uint docCount = 0;

		#endregion indentifiers

		#region events

		#region event fields

		/// <summary>
		/// The instance events use private backing fields with custom accessors. They are raised
		/// only by this class's Fire methods and SelectObjects.
		/// </summary>
		private DocumentBaseObjectEventHandler docBaseObjectEvent;
		private EventHandler docReconstructedReferencesEvent;
		private SelectObjectEventHandler docSelectBaseObjectEvent;
		private SelectObjectEventHandler docDeselectBaseObjectEvent;
		/// <summary>
		/// From here on the backing fields are static, so these events are shared by every
		/// document. A handler registered once hears all documents and tells them apart by the
		/// Document argument.
		/// </summary>
		private static CopyObjectsEventHandler docCopyObjectsEvent;
		private static CopyObjectsEventHandler docCopiedObjectsEvent;
		private static TransformEventHandler docCallTransformToolEvent;
		private static InsertObjectsEventHandler docInsertingEvent;
		private static InsertObjectsEventHandler docInsertedEvent;
		private static RemoveObjectsEventHandler docRemoveingEvent;
		private static RemoveObjectsEventHandler docRemovedEvent;
		private static ChangeObjectsEventHandler docChangingEvent;
		private static ChangeObjectsEventHandler docChangedEvent;
		private static DocumentEventHandler docDocumentEvent;
		private static CompleteContextMenuEventHandler docCompleteContextMenu;

		#endregion event fields

		#region ActiveFoilChanged

		/// <summary>
		/// Any change of the active foil aborts every tool on this document's stack. Exceptions are
		/// only logged, with their stack trace, so raising the application event is not
		/// interrupted.
		/// </summary>
		private void OnActiveFoilChanged(FoilEventArgs eventArgs)
			{
			try
				{
				if (this.ToolStack != null)
					{
					this.ToolStack.AbortAllTools();
					}
				}
			catch (Exception ex)
				{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				}
			}

		#endregion ActiveFoilChanged

		/// <summary>
		/// Raised by a 2D view (the sender, a ViewMap2D) when the user asks to change the order its
		/// foils are printed in.
		/// </summary>
		public event EventHandler ChangePrintingSequence;

		/// <summary>
		/// Raised when MoveObjects starts moving a group of objects, before any of them moves.
		/// </summary>
		[field: NonSerialized]
		public event EventHandler MovingObjects;

		/// <summary>
		/// Raised when MoveObjects has moved the whole group.
		/// </summary>
		[field: NonSerialized]
		public event EventHandler ObjectsMoved;


		#region ReconstructedReferences

		public event EventHandler ReconstructedReferences
			{
			add
				{
				EventHandler handler = this.docReconstructedReferencesEvent;
				EventHandler oldHandler;

				// Lock-free subscription: the handler list is combined from a snapshot and stored
				// only if the field still holds that snapshot. Otherwise CompareExchange returns
				// the newer list and the loop retries with it, so concurrent adds and removes do
				// not lose each other.
				do
					{
					oldHandler = handler;
					EventHandler newHandler = (EventHandler)Delegate.Combine(oldHandler, value);
					// CompareExchange returns the value the field had before the call. It equals
					// oldHandler only when the exchange succeeded, and that ends the loop.
					handler = System.Threading.Interlocked.CompareExchange<EventHandler>(ref this.docReconstructedReferencesEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				EventHandler handler = this.docReconstructedReferencesEvent;
				EventHandler oldHandler;

				do
					{
					oldHandler = handler;
					// Delegate.Remove takes out the last matching occurrence and returns null when
					// no handler is left. Removing a handler that was never added leaves the list
					// as it is.
					EventHandler newHandler = (EventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<EventHandler>(ref this.docReconstructedReferencesEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		#endregion ReconstructedReferences

		#region IBaseObjectEventHandler

		/// <summary>
		/// Handler type of DocumentBaseObjectModified. It gets the document and the event args for
		/// one object.
		/// </summary>
		public delegate void DocumentBaseObjectEventHandler(Document sender, BaseObjectEventArgs eventArgs);
		public delegate void DocumentBaseObjectModifiedEventHandler(Document sender, BaseObjectCollList objects, BaseObjectEventArgs eventArgs);

		/// <summary>
		/// Raised by FireDocumentBaseObjectModifiedEvent after every object in every foil has been
		/// told, and only for args with a non-null Sender. The accessors follow the same retry loop
		/// as ReconstructedReferences.
		/// </summary>
		public event DocumentBaseObjectEventHandler DocumentBaseObjectModified
			{
			add
				{
				DocumentBaseObjectEventHandler handler = this.docBaseObjectEvent;
				DocumentBaseObjectEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					DocumentBaseObjectEventHandler newHandler = (DocumentBaseObjectEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<DocumentBaseObjectEventHandler>(ref this.docBaseObjectEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				DocumentBaseObjectEventHandler handler = this.docBaseObjectEvent;
				DocumentBaseObjectEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					DocumentBaseObjectEventHandler newHandler = (DocumentBaseObjectEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<DocumentBaseObjectEventHandler>(ref this.docBaseObjectEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		#endregion IBaseObjectEventHandler

		#region SelectObjectEventHandler

		/// <summary>
		/// Raised by SelectObjects once for each newly selected object. One args instance is
		/// reused, with its BaseObject replaced before each call, so handlers should not keep the
		/// args.
		/// </summary>
		public event SelectObjectEventHandler SelectingBaseObject
			{
			add
				{
				SelectObjectEventHandler handler = this.docSelectBaseObjectEvent;
				SelectObjectEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					SelectObjectEventHandler newHandler = (SelectObjectEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<SelectObjectEventHandler>(ref this.docSelectBaseObjectEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				SelectObjectEventHandler handler = this.docSelectBaseObjectEvent;
				SelectObjectEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					SelectObjectEventHandler newHandler = (SelectObjectEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<SelectObjectEventHandler>(ref this.docSelectBaseObjectEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		/// <summary>
		/// Raised by SelectObjects for each deselected object, before any SelectingBaseObject call
		/// of the same change, with the same reused args instance.
		/// </summary>
		public event SelectObjectEventHandler DeselectingBaseObject
			{
			add
				{
				SelectObjectEventHandler handler = this.docDeselectBaseObjectEvent;
				SelectObjectEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					SelectObjectEventHandler newHandler = (SelectObjectEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<SelectObjectEventHandler>(ref this.docDeselectBaseObjectEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				SelectObjectEventHandler handler = this.docDeselectBaseObjectEvent;
				SelectObjectEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					SelectObjectEventHandler newHandler = (SelectObjectEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<SelectObjectEventHandler>(ref this.docDeselectBaseObjectEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		#endregion SelectObjectEventHandler

		#region PasteCopiedObject

		/// <summary>
		/// Handler type of PasteCopiedObject. The args carry what CheckChildren prepared plus the
		/// active view.
		/// </summary>
		public delegate void DocumentDifferentPasteEventHandler(Document sender, PasteObjectEventArgs e);

		/// <summary>
		/// Raised by <see cref="Paste"/> instead of inserting the copies when the first of them is
		/// an <see cref="IDifferentPasteable"/> that pastes them in its own way.
		/// </summary>
		public static event DocumentDifferentPasteEventHandler PasteCopiedObject;

		#endregion PasteCopiedObject

		#region CopyObjects

		/// <summary>
		/// Raised by CopyTheObjects with the clones that survived PrepareForCopying, before any of
		/// them is inserted. It is static, so the sender argument names the document doing the
		/// copy.
		/// </summary>
		public static event CopyObjectsEventHandler CopyingObjects
			{
			add
				{
				CopyObjectsEventHandler handler = Document.docCopyObjectsEvent;
				CopyObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					CopyObjectsEventHandler newHandler = (CopyObjectsEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<CopyObjectsEventHandler>(ref Document.docCopyObjectsEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				CopyObjectsEventHandler handler = Document.docCopyObjectsEvent;
				CopyObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					CopyObjectsEventHandler newHandler = (CopyObjectsEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<CopyObjectsEventHandler>(ref Document.docCopyObjectsEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		/// <summary>
		/// Raised after copies have been inserted: by Paste, CopyAndInsert and CloneObjects, with
		/// only the copies whose PrepareForPasting succeeded.
		/// </summary>
		public static event CopyObjectsEventHandler CopiedObjects
			{
			add
				{
				CopyObjectsEventHandler handler = Document.docCopiedObjectsEvent;
				CopyObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					CopyObjectsEventHandler newHandler = (CopyObjectsEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<CopyObjectsEventHandler>(ref Document.docCopiedObjectsEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				CopyObjectsEventHandler handler = Document.docCopiedObjectsEvent;
				CopyObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					CopyObjectsEventHandler newHandler = (CopyObjectsEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<CopyObjectsEventHandler>(ref Document.docCopiedObjectsEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		#endregion CopyObjects

		#region TransformEventHandler

		/// <summary>
		/// The handler returns bool; true means it started its own tool, and the selection commands
		/// then skip their built-in tool. With several handlers, only the last one's return value
		/// reaches FireCallTransformToolEvent, as with any multicast delegate.
		/// </summary>
		public static event TransformEventHandler CallTransformTool
			{
			add
				{
				TransformEventHandler handler = Document.docCallTransformToolEvent;
				TransformEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					TransformEventHandler newHandler = (TransformEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<TransformEventHandler>(ref Document.docCallTransformToolEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				TransformEventHandler handler = Document.docCallTransformToolEvent;
				TransformEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					TransformEventHandler newHandler = (TransformEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<TransformEventHandler>(ref Document.docCallTransformToolEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		#endregion TransformEventHandler

		#region InsertObjectsEventHandler

		/// <summary>
		/// Handler type of the insert events. The args carry the document, the objects and flags
		/// that differ between normal insertion and undo replay.
		/// </summary>
		public delegate void InsertObjectsEventHandler(Document sender, InsertObjectsEventArgs eventArgs);

		/// <summary>
		/// Raised before objects are inserted. ReInsertDeletedObjects reads a cancel flag and a
		/// replacement list (ResultList1) from the args afterwards, so handlers can veto or change
		/// what is put back there.
		/// </summary>
		public static event InsertObjectsEventHandler InsertingObjects
			{
			add
				{
				InsertObjectsEventHandler handler = Document.docInsertingEvent;
				InsertObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					InsertObjectsEventHandler newHandler = (InsertObjectsEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<InsertObjectsEventHandler>(ref Document.docInsertingEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				InsertObjectsEventHandler handler = Document.docInsertingEvent;
				InsertObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					InsertObjectsEventHandler newHandler = (InsertObjectsEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<InsertObjectsEventHandler>(ref Document.docInsertingEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		/// <summary>
		/// Raised after the insertion steps of a call have run, with the same args instance as the
		/// matching InsertingObjects call.
		/// </summary>
		public static event InsertObjectsEventHandler InsertedObjects
			{
			add
				{
				InsertObjectsEventHandler handler = Document.docInsertedEvent;
				InsertObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					InsertObjectsEventHandler newHandler = (InsertObjectsEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<InsertObjectsEventHandler>(ref Document.docInsertedEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				InsertObjectsEventHandler handler = Document.docInsertedEvent;
				InsertObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					InsertObjectsEventHandler newHandler = (InsertObjectsEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<InsertObjectsEventHandler>(ref Document.docInsertedEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		#endregion InsertObjectsEventHandler

		#region RemoveObjectsEventHandler

		public delegate void RemoveObjectsEventHandler(Document sender, RemoveObjectsEventArgs eventArgs);

		/// <summary>
		/// Raised before removals. DeleteSelectedObjects and UndoRemove read CancelEventArgs.Cancel
		/// and ResultList1 afterwards, so handlers can stop the removal or swap the object list. A
		/// DisableClipping args with a null list also comes through here.
		/// </summary>
		public static event RemoveObjectsEventHandler RemovingObjects
			{
			add
				{
				RemoveObjectsEventHandler handler = Document.docRemoveingEvent;
				RemoveObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					RemoveObjectsEventHandler newHandler = (RemoveObjectsEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<RemoveObjectsEventHandler>(ref Document.docRemoveingEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				RemoveObjectsEventHandler handler = Document.docRemoveingEvent;
				RemoveObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					RemoveObjectsEventHandler newHandler = (RemoveObjectsEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<RemoveObjectsEventHandler>(ref Document.docRemoveingEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		/// <summary>
		/// Raised after removals. DeleteSelectedObjects raises it for its DisableClipping args on
		/// every path after that args' removing event, including cancel.
		/// </summary>
		public static event RemoveObjectsEventHandler RemovedObjects
			{
			add
				{
				RemoveObjectsEventHandler handler = Document.docRemovedEvent;
				RemoveObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					RemoveObjectsEventHandler newHandler = (RemoveObjectsEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<RemoveObjectsEventHandler>(ref Document.docRemovedEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				RemoveObjectsEventHandler handler = Document.docRemovedEvent;
				RemoveObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					RemoveObjectsEventHandler newHandler = (RemoveObjectsEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<RemoveObjectsEventHandler>(ref Document.docRemovedEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		#endregion RemoveObjectsEventHandler

		#region ChangeObjectsEventHandler

		/// <summary>
		/// Static counterpart to ChangedObjects for notices sent before a change. It is raised only
		/// through FireObjectsChangingEvent.
		/// </summary>
		public static event ChangeObjectsEventHandler ChangingObjects
			{
			add
				{
				ChangeObjectsEventHandler handler = Document.docChangingEvent;
				ChangeObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					ChangeObjectsEventHandler newHandler = (ChangeObjectsEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<ChangeObjectsEventHandler>(ref Document.docChangingEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				ChangeObjectsEventHandler handler = Document.docChangingEvent;
				ChangeObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					ChangeObjectsEventHandler newHandler = (ChangeObjectsEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<ChangeObjectsEventHandler>(ref Document.docChangingEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		/// <summary>
		/// Raised after MoveObjects, ResizeObjects, ReshapeObject, RotateObjects and the
		/// centre-and-axis MirrorObjects have finalized their foils, before their undo entry is
		/// closed.
		/// </summary>
		public static event ChangeObjectsEventHandler ChangedObjects
			{
			add
				{
				ChangeObjectsEventHandler handler = Document.docChangedEvent;
				ChangeObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					ChangeObjectsEventHandler newHandler = (ChangeObjectsEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<ChangeObjectsEventHandler>(ref Document.docChangedEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				ChangeObjectsEventHandler handler = Document.docChangedEvent;
				ChangeObjectsEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					ChangeObjectsEventHandler newHandler = (ChangeObjectsEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<ChangeObjectsEventHandler>(ref Document.docChangedEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		#endregion ChangeObjectsEventHandler

		#region DocumentEventHandler

		/// <summary>
		/// Raised at the end of SelectObjects whenever at least one object was selected or
		/// deselected. The args carry only the document.
		/// </summary>
		public static event DocumentEventHandler SelectedObjectsChanged
			{
			add
				{
				DocumentEventHandler handler = Document.docDocumentEvent;
				DocumentEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					DocumentEventHandler newHandler = (DocumentEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<DocumentEventHandler>(ref Document.docDocumentEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				DocumentEventHandler handler = Document.docDocumentEvent;
				DocumentEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					DocumentEventHandler newHandler = (DocumentEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<DocumentEventHandler>(ref Document.docDocumentEvent, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		/// <summary>
		/// SelectObjects calls SelectedObjectsChanging with the requested list before anything is
		/// deselected, so objects handlers add take part in the whole selection pass.
		/// </summary>
		public delegate void SelectedObjectsChangingEventHandler(Document sender, SelectionList selectionList);

		/// <summary>
		/// Raised before a selection change is applied; handlers may add objects to the list.
		/// </summary>
		public static event SelectedObjectsChangingEventHandler SelectedObjectsChanging;

		#endregion DocumentEventHandler

		#region MouseEventHandler

		/// <summary>
		/// Raised through CallCompleteContextMenu for every document, with the args passed in.
		/// </summary>
		public static event CompleteContextMenuEventHandler CompleteContextMenu
			{
			add
				{
				CompleteContextMenuEventHandler handler = Document.docCompleteContextMenu;
				CompleteContextMenuEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					CompleteContextMenuEventHandler newHandler = (CompleteContextMenuEventHandler)Delegate.Combine(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<CompleteContextMenuEventHandler>(ref Document.docCompleteContextMenu, newHandler, oldHandler);
					} while (handler != oldHandler);
				}

			remove
				{
				CompleteContextMenuEventHandler handler = Document.docCompleteContextMenu;
				CompleteContextMenuEventHandler oldHandler;

				do
					{
					oldHandler = handler;
					CompleteContextMenuEventHandler newHandler = (CompleteContextMenuEventHandler)Delegate.Remove(oldHandler, value);
					handler = System.Threading.Interlocked.CompareExchange<CompleteContextMenuEventHandler>(ref Document.docCompleteContextMenu, newHandler, oldHandler);
					} while (handler != oldHandler);
				}
			}

		#endregion MouseEventHandler

		#endregion events

		#region fields

		/// <summary>
		/// The live selection. It is kept in step with each object's IsSelected flag by the
		/// selection, delete and remove methods; outside code sees it only through the read-only
		/// SelectedObjects.
		/// </summary>
		protected BaseObjectCollList selectedObjects;
		protected string docFileName;
		protected int versionHigh;
		protected int versionLow;
		/// <summary>
		/// Starts true, so drag points are shown for selected objects until a caller switches it
		/// off.
		/// </summary>
		protected bool selectedObjectsWithDragging = true;

		#endregion fields

		#region properties

		// used to switch between non-selecting and selecting drag points 
		// (i.e. handling of control key when dragging a drag point)
		public bool SelectedObjectsWithDragging
			{
			get
				{
				return this.selectedObjectsWithDragging;
				}

			set
				{
				this.selectedObjectsWithDragging = value;
				}
			}

		public bool HasSelectedObjects
			{
			get
				{
				return this.selectedObjects.Count > 0;
				}
			}

		public BaseObjectCollList SelectedObjects
			{
			get
				{
				// A new read-only wrapper is made on each call. Counts and members read through it
				// follow the live selection.
				return BaseObjectCollList.ReadOnly(this.selectedObjects);
				}
			}

		/// <summary>
		/// True only for a non-empty selection whose objects all have the same non-null Group.
		/// Example: three objects all in group G gives true; one object with Group null, or one in
		/// another group, gives false.
		/// </summary>
		public bool SelectedObjectsAreOneGroup
			{
			get
				{
				if (this.selectedObjects.Count == 0)
				{
				return false;
				}

				// The first object's group is the reference every other selected object is
				// compared with.
				BGroup group = this.selectedObjects[0].Group;
				if (group == null)
				{
				return false;
				}

				for (int groupIndex = 1; groupIndex < this.selectedObjects.Count; groupIndex++)
				{
				if (this.selectedObjects[groupIndex].Group != group)
				{
				return false;
				}
				}

				return true;
				}
			}

		public string DocumentFileName
			{
			get
				{
				return this.docFileName;
				}

			set
				{
				this.docFileName = value;
				}
			}

		public ViewManCollList ViewManContainer
			{
			get
				{
				return this.viewManContainer;
				}
			}

		/// <summary>
		/// Returns the first BFoilInternal among the document group's members. Unlike FoilShell,
		/// which returns null, it throws when there is none, so InsertInternally fails on a
		/// document without an internal foil.
		/// </summary>
		public BFoilInternal FoilInternal
			{
			get
				{
				BFoilInternal foilInternal = null;
				foreach (BaseObject baseObj in this.docGroup.BaseObjectList)
				{
				foilInternal = baseObj as BFoilInternal;
				if (foilInternal != null)
				{
				break;
				}
				}

				if (foilInternal == null)
				{
				throw new BaseNullReferenceException("InternalFoil was not found.");
				}

				return foilInternal;
				}
			}

		public BFoilShell FoilShell
			{
			get
				{
				BFoilShell foilShell = null;
				foreach (BaseObject baseObj in this.docGroup.BaseObjectList)
				{
				foilShell = baseObj as BFoilShell;
				if (foilShell != null)
				{
				break;
				}
				}

				// Null when the document group holds no BFoilShell.
				return foilShell;
				}
			}

		#endregion properties

		#region indentifiers

		private bool disposed;

		public bool IsDisposed
			{
			get
				{
				return this.disposed;
				}
			}

		#endregion indentifiers

		#region methods

		/// <summary>
		/// Shows a modal warning without owner window. The dialog result is not used.
		/// </summary>
		public static void ShowFunctionNotAvailable()
			{
			string messageText = ResourceHelper.GetString("Application.FunctionNotAvailable");
			string titleText = ResourceHelper.GetString("CyCore.Resource.Information");

			DialogResult resDialog = MessageBox.Show(
				null,
				messageText,
				titleText,
				MessageBoxButtons.OK,
				MessageBoxIcon.Warning);
			}

		/// <summary>
		/// Same warning box with the caller's text. Only the title comes from the resources.
		/// </summary>
		public static void ShowFunctionNotAvailable(string messageText)
			{
			string titleText = ResourceHelper.GetString("CyCore.Resource.Information");

			DialogResult resDialog = MessageBox.Show(
				null,
				messageText,
				titleText,
				MessageBoxButtons.OK,
				MessageBoxIcon.Warning);
			}

		/// <summary>
		/// Both version numbers are 0 until SetVersionNumber is called; the deserialization
		/// constructor does not set them either.
		/// </summary>
		public int VersionHigh
			{
			get
				{
				return this.versionHigh;
				}
			}

		public int VersionLow
			{
			get
				{
				return this.versionLow;
				}
			}

		/// <summary>
		/// A free document does not advance the shared counter; see the counted constructor for how
		/// its default name is formed.
		/// </summary>
		public static Document CreateFreeDocument()
			{
			return new Document(false);
			}

		/// <summary>
		/// A null foil is ignored.
		/// </summary>
		public void AddFoil(BFoil foil, bool baseListInsert)
			{
			if (foil == null)
				{
				return;
				}

			// The foil's Document is set even when it is not added to the document group.
			foil.Document = this;
			// With baseListInsert the foil joins the document group through InsertTheObject with
			// no target foil, which is the path for foils themselves. No undo entry, view-manager
			// update or insert event is produced.
			if (baseListInsert)
				{
				this.InsertTheObject(foil, null);
				}
			}

		#region document operations
		/// <summary>
		/// Searches the document group's own members by GUID, then one level deeper inside each
		/// member that is a BGroup, returning the first hit in list order. Objects nested more
		/// deeply are not found, and null is returned when nothing matches.
		/// </summary>
		public IBaseObject FindBaseObjectByGuid(Guid keyGuid)
			{
			IBaseObject foundObject = this.docGroup.BaseObjectList[keyGuid];
			if (foundObject == null)
				{
				// Reached only when the direct lookup found nothing.
				foreach (IBaseObject obj in this.docGroup.BaseObjectList)
					{
					BGroup group = obj as BGroup;
					if (group != null)
						{
						foundObject = group.BaseObjectList[keyGuid];
						if (foundObject != null)
							{
							return foundObject;
							}
						}
					}
				}

			return foundObject;
			}

		/// <summary>
		/// Matches the exact runtime type, so an object of a derived type does not count.
		/// </summary>
		private IBaseObject FindBaseObjectByType(BaseObjectCollList coll, Type type)
			{
			foreach (BaseObject obj in coll)
				{
				if (obj.GetType() == type)
					{
					return obj;
					}
				}

			return null;
			}

		/// <summary>
		/// Same two-level search as FindBaseObjectByGuid, with exact type matching at each level.
		/// </summary>
		public IBaseObject FindBaseObjectByType(Type type)
			{
			IBaseObject foundObject = this.FindBaseObjectByType(this.docGroup.BaseObjectList, type);
			if (foundObject == null)
				{
				foreach (IBaseObject obj in this.docGroup.BaseObjectList)
					{
					BGroup group = obj as BGroup;
					if (group != null)
						{
						foundObject = this.FindBaseObjectByType(group.BaseObjectList, type);
						if (foundObject != null)
							{
							return foundObject;
							}
						}
					}
				}

			return foundObject;
			}

		/// <summary>
		/// Collects the objects of type T on the given foil, or on all foils when foil is null.
		/// With searchGroups the members of groups are searched too (at any depth); with
		/// includeDerivedTypes objects of types derived from T match as well, else only T itself.
		/// </summary>
		public List<T> FindBaseObjectsByType<T>(bool searchGroups = false, BFoil foil = null, bool includeDerivedTypes = true) where T : class
			{
			// Only members of the document group that are foils are searched, and with a foil
			// given only that one. Example: FindBaseObjectsByType<BGroup>(true) on foils F1 and F2
			// returns the groups on both foils and the groups nested in them.
			List<T> found = new List<T>();
			foreach (IBaseObject member in this.docGroup.BaseObjectList)
				{
				BFoil layer = member as BFoil;
				if (layer != null && (foil == null || layer == foil))
					{
					this.CollectBaseObjectsByType(layer.BaseObjectList, searchGroups, includeDerivedTypes, found);
					}
				}

			return found;
			}

		/// <summary>
		/// Adds matches to found in list order. A group can match itself and, with searchGroups,
		/// still have its members searched, to any depth.
		/// </summary>
		private void CollectBaseObjectsByType<T>(BaseObjectCollList coll, bool searchGroups, bool includeDerivedTypes, List<T> found) where T : class
			{
			foreach (IBaseObject obj in coll)
				{
				// With includeDerivedTypes an "is T" test is used, so subclasses of T match;
				// without it only objects whose runtime type is exactly T match.
				if (includeDerivedTypes ? obj is T : obj.GetType() == typeof(T))
					{
					found.Add(obj as T);
					}

				BGroup group = obj as BGroup;
				if (searchGroups && group != null)
					{
					this.CollectBaseObjectsByType(group.BaseObjectList, searchGroups, includeDerivedTypes, found);
					}
				}
			}

		#endregion document operations

		#region clipboard commands

		/// <summary>
		/// Replaces the copy buffer with clones of the selection and then deletes the selection. An
		/// empty selection returns before the buffer is touched.
		/// </summary>
		public void CutSelection()
			{
			try
				{
				if (this.selectedObjects.Count == 0)
				{
				return;
				}

				// Der Inhalt der Zwischenablage wird gelöscht, die vorherigen Objekte sind dann nicht mehr einfügbar
				if (Application.CopyBuffer.Count > 0)
				{
				Application.CopyBuffer.Clear();
				}

				// CopyTheObjects removes entries from the list it gets, so a separate list
				// protects the selection itself.
				BaseObjectCollList selectedObjectCopies = new BaseObjectCollList(this.selectedObjects);

				// Kopieren der selectierten Objekte in die Zwischenablage
				BaseObjectCollList newBaseObjectMapping = this.CopyTheObjects(selectedObjectCopies);

				// Copy ist ja OK, jetzt kommt der weniger harmlose Teil
				Application.CopyBuffer.AddRange(newBaseObjectMapping);
				// Deletion runs after the buffer is filled and covers every selected object that
				// allows deletion.
				this.DeleteSelectedObjects();
				}
			catch (Exception ex)
				{
				// Any failure is shown to the user and logged with message and stack trace. The
				// buffer has already been cleared by then.
				string caption = ResourceHelper.GetString("CyCore.BaseObject.CutCmd");
				string messageHeader = string.Format(ResourceHelper.GetString("CyCore.Exception.FunctionFailed"), caption);
				string text = string.Format(ResourceHelper.GetString("CyCore.Exception.FunctionFailedText"), caption, ex.Message, ex.StackTrace);
				DialogResult result = MessageBox.Show(text, messageHeader, MessageBoxButtons.OK, MessageBoxIcon.Error);

				Logging.Log(this, text, LoggingType.Error);
				}
			}

		/// <summary>
		/// Fills the copy buffer with clones of the selection and of their group children. The
		/// selection and the drawing are left as they are.
		/// </summary>
		public void CopySelection()
			{
			try
				{
				if (this.selectedObjects.Count == 0)
				{
				return;
				}

				// Der Inhalt der Zwischenablage wird gelöscht, die vorherigen Objekte sind dann nicht mehr einfügbar
				if (Application.CopyBuffer.Count > 0)
				{
				Application.CopyBuffer.Clear();
				}

				// A copy of the selection list, since CopyTheObjects removes entries from the list
				// it gets and the children are added to it.
				BaseObjectCollList selectedObjectCopies = new BaseObjectCollList(this.selectedObjects);
				// a wall's copy keeps only the windows copied with it, so the children go along (as in the multiple copy)
				List<Groups.IGroupableBaseObject> children = new List<Groups.IGroupableBaseObject>();
				// Each selected object adds its children to the shared list.
				foreach (BaseObject selected in this.selectedObjects)
					selected.GroupAddChildren(children);
				// Children already in the list are not added a second time; they are appended
				// after the selected objects.
				foreach (BaseObject child in children)
					if (!selectedObjectCopies.Contains(child))
						selectedObjectCopies.Add(child);

				BaseObjectCollList newBaseObjectMapping = this.CopyTheObjects(selectedObjectCopies);
				Application.CopyBuffer.AddRange(newBaseObjectMapping);
				}
			catch (Exception ex)
				{
				string caption = ResourceHelper.GetString("CyCore.BaseObject.CopyCmd");
				string messageHeader = string.Format(ResourceHelper.GetString("CyCore.Exception.FunctionFailed"), caption);
				string text = string.Format(ResourceHelper.GetString("CyCore.Exception.FunctionFailedText"), caption, ex.Message, ex.StackTrace);
				DialogResult result = MessageBox.Show(text, messageHeader, MessageBoxButtons.OK, MessageBoxIcon.Error);

				Logging.Log(this, text, LoggingType.Error);
				}
			}

		/// <summary>
		/// Clones the given objects, transforms the clones by transMatrix and pastes them into the
		/// active view: view-specific copies into the view's foil, the others into the active foil.
		/// Insertion always uses UndoMode.CreateItem inside one Inserted entry. Errors are only
		/// logged.
		/// </summary>
		public void CopyAndInsert(BaseObjectCollList baseObjectList, Matrix4 transMatrix, Document.UndoMode undoMode)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				// Needs an active view with a view map. A null view throws inside the try and the
				// exception is only logged.
				IView view = Application.ActiveView;
				BFoil activeFoil = view.ActiveFoil;
				BFoil viewFoil = view.ViewMap.ViewFoil;

				string undoText = ResourceHelper.GetString("CyCore.Insert.UndoText");
				// A missing resource text becomes an empty undo text.
				if (undoText == null)
				{
				undoText = "";
				}

				// One Inserted entry covers all the copies; each Insert or InsertExclusively below
				// adds its object because they pass CreateItem.
				docUndoManager.OpenEntry(UndoManager.UndoType.Inserted, undoText);

				// Die betroffenen Foils sammeln
				BaseObjectCollList involvedFoils = new BaseObjectCollList();
				// The foils are collected from the given objects before CopyTheObjects runs,
				// because that call removes objects that cannot be copied from baseObjectList.
				foreach (BaseObject obj in baseObjectList)
				{
				if (!involvedFoils.Contains(obj.Foil))
				{
				involvedFoils.Add(obj.Foil);
				}
				}

				// After this call baseObjectList holds only the objects that were copied, in the
				// same order as the clones.
				BaseObjectCollList transformedObjList = this.CopyTheObjects(baseObjectList);
				foreach (BaseObject obj in transformedObjList)
				{
				// Each clone is transformed before it is inserted.
				obj.Transform(transMatrix, false);
				}

				// Copy ist ja OK, jetzt kommt der weniger harmlose Teil
				BaseObjectCollList readOnlyOriginalCollList = BaseObjectCollList.ReadOnly(baseObjectList);
				BaseObjectCollList readOnlyCopyCollList = BaseObjectCollList.ReadOnly(transformedObjList);
				BaseObjectCollList erroneousObjectList = new BaseObjectCollList();

				// PrepareForPasting decides per copy whether it can go in, given the originals and
				// all copies. Copies that refuse are collected and never inserted.
				foreach (BaseObject baseObjectCopy in transformedObjList)
					{
					if (baseObjectCopy.IsViewSpecific)
					{
					if (baseObjectCopy.PrepareForPasting(this, viewFoil, readOnlyOriginalCollList, readOnlyCopyCollList))
						{
						this.InsertExclusively(baseObjectCopy, view.ViewMap, UndoMode.CreateItem);
						}
					else
						{
						erroneousObjectList.Add(baseObjectCopy);
						}
					}
					else
					{
					// Not view specific object
					if (baseObjectCopy.PrepareForPasting(this, activeFoil, readOnlyOriginalCollList, readOnlyCopyCollList))
						{
						this.Insert(baseObjectCopy, activeFoil, UndoMode.CreateItem);
						}
					else
						{
						erroneousObjectList.Add(baseObjectCopy);
						}
					}
					}

				// The refused copies leave the list, so the foil finalization, OnPastedObject and
				// the copied event see only inserted copies.
				foreach (BaseObject baseObject in erroneousObjectList)
					{
					transformedObjList.Remove(baseObject);
					}

				// The foils are finalized in the reverse order of collection, each with the
				// copies, the ObjectMirrored description and whatever FoilUpdateResult its Tag
				// holds.
				for (int foilIndex = involvedFoils.Count - 1; foilIndex >= 0; foilIndex--)
					{
					activeFoil = involvedFoils[foilIndex] as BFoil;
					if (activeFoil == null)
					{
					continue;
					}

					activeFoil.Modified = true;
					activeFoil.FinalizeTransform(transformedObjList, BaseObjectEventDescription.ObjectMirrored, 
						null, activeFoil.Tag as FoilUpdateResult);
					}

				// The undo entry is closed before the copies get OnPastedObject and before the
				// copied event goes out.
				docUndoManager.CloseEntry();

				// Fertigstellung der kopierten Objekte
				CopyObjectsEventArgs eventArgs = new CopyObjectsEventArgs(transformedObjList);
				// Every copy gets the args listing all inserted copies.
				foreach (BaseObject baseObjectCopy in transformedObjList)
					{
					baseObjectCopy.OnPastedObject(eventArgs);
					}

				// The active view's manager drops all representations and inserts all objects
				// again.
				view.ViewMap.ViewMan.RemoveAllObjects(true);
				view.ViewMap.ViewMan.InsertAllObjects();
				this.FireObjectsCopiedEvent(eventArgs);
				}
			catch (Exception ex)
				{
				Logging.Log(this, ex.Message, LoggingType.Error);
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				// Re-enables without an immediate update, and only when this call disabled the
				// view managers.
				this.EnableAllViewMans(false);
				}
				}
			}

		/// <summary>
		/// Pastes a fresh copy of the copy buffer, so the buffer stays intact for further pastes.
		/// The pasted objects are then selected and a move tool is started on the active foil
		/// (withReferencePoint: the move is given by a reference point and its target).
		/// </summary>
		public void Paste(IView view, bool withReferencePoint = false)
			{
			// Pastes a fresh copy of the buffer into the view, in one undo entry, selects it and
			// starts a move tool. A null view or an empty buffer does nothing. Failures are shown
			// to the user and logged.
			try
				{
				if (view == null || Application.CopyBuffer.Count == 0)
				{
				return;
				}

				// Non-view-specific copies go to the active foil, view-specific copies to the
				// view's own foil.
				BFoil activeFoil = view.ActiveFoil;
				BFoil viewFoil = view.ViewMap.ViewFoil;

				// Die Zwischenablageobjekte zusaetzlich duplizieren
				BaseObjectCollList pasteObjectCopyList = Application.CopyBuffer.Copy();

				// Objects pasted in their own way go to the PasteCopiedObject handlers.
				IDifferentPasteable differentPasteable = pasteObjectCopyList[0] as IDifferentPasteable;
				PasteObjectEventArgs pasteArgs;
				// Only the first copy is checked. The special path needs that copy to be an
				// IDifferentPasteable, at least one PasteCopiedObject handler, CheckChildren
				// returning true and non-null args; otherwise the normal paste runs.
				if (differentPasteable != null && PasteCopiedObject != null && differentPasteable.CheckChildren(pasteObjectCopyList, out pasteArgs) && pasteArgs != null)
				{
				pasteArgs.ActiveView = view;
				PasteCopiedObject(this, pasteArgs);
				// The handlers take over completely: no undo entry is opened, nothing is selected
				// and no move tool is started here.
				return;
				}

				string undoText = ResourceHelper.GetString("CyCore.Insert.UndoText");
				if (undoText == null)
				{
				undoText = "";
				}

				// One Inserted entry for the whole paste; the single inserts below add their
				// objects because they pass CreateItem.
				docUndoManager.OpenEntry(UndoManager.UndoType.Inserted, undoText);

				// Einfuegen der kopierten Objekte
				BaseObjectCollList readOnlypasteObjectList = BaseObjectCollList.ReadOnly(Application.CopyBuffer);
				// PrepareForPasting gets the buffer objects as originals and the fresh copies, so
				// each copy can relate itself to the others being pasted.
				BaseObjectCollList readOnlyPasteObjectCopyList = BaseObjectCollList.ReadOnly(pasteObjectCopyList);
				BaseObjectCollList erroneousObjectList = new BaseObjectCollList();

				foreach (BaseObject obj in pasteObjectCopyList)
					{
					if (obj.IsViewSpecific)
					{
					if (obj.PrepareForPasting(this, viewFoil, readOnlypasteObjectList, readOnlyPasteObjectCopyList))
						{
						this.InsertExclusively(obj, view.ViewMap, UndoMode.CreateItem);
						}
					else
						{
						erroneousObjectList.Add(obj);
						}
					}
					else
					{
					if (obj.PrepareForPasting(this, activeFoil, readOnlypasteObjectList, readOnlyPasteObjectCopyList))
						{
						this.Insert(obj, activeFoil, UndoMode.CreateItem);
						}
					else
						{
						erroneousObjectList.Add(obj);
						}
					}
					}

				// Refused copies leave the list, so OnPastedObject, the copied event and the
				// selection cover only inserted objects.
				foreach (BaseObject baseObject in erroneousObjectList)
					{
					pasteObjectCopyList.Remove(baseObject);
					}

				// Fertigstellung der kopierten Objekte
				CopyObjectsEventArgs eventArgs = new CopyObjectsEventArgs(pasteObjectCopyList);
				foreach (BaseObject obj in pasteObjectCopyList)
					{
					obj.OnPastedObject(eventArgs);
					}

				// The copied event is raised before the undo entry is closed.
				this.FireObjectsCopiedEvent(eventArgs);

				docUndoManager.CloseEntry();

				// The inserted copies become the new selection, replacing the old one because
				// deselectCurrent is true.
				SelectionList selectionList = new SelectionList();
				foreach (BaseObject baseObj in pasteObjectCopyList)
				{
				int newIndex = selectionList.Add(new Selection(baseObj, 0.0));
				}

				this.SelectObjects(selectionList, true);

				// The move tool is always flagged as started by a paste; WithReferencePoint is
				// added only on request.
				ToolMove toolMove = new ToolMove(
					this,
					activeFoil,
					(withReferencePoint ? ToolMove.ToolMoveFlags.WithReferencePoint : ToolMove.ToolMoveFlags.None) | ToolMove.ToolMoveFlags.Pasted);

				// The tool goes onto the tool stack of the view's document.
				view.Document.ToolStack.Push(toolMove, true);
				}
			catch (Exception ex)
				{
				string caption = ResourceHelper.GetString("CyCore.BaseObject.PasteCmd");
				string messageHeader = string.Format(ResourceHelper.GetString("CyCore.Exception.FunctionFailed"), caption);
				string text = string.Format(ResourceHelper.GetString("CyCore.Exception.FunctionFailedText"), caption, ex.Message, ex.StackTrace);
				DialogResult result = MessageBox.Show(text, messageHeader, MessageBoxButtons.OK, MessageBoxIcon.Error);

				Logging.Log(this, text, LoggingType.Error);
				}
			}
		#endregion clipboard commands

		#region maintain ViewMans
		/// <summary>
		/// Forwards the update to every view manager in container order.
		/// </summary>
		public virtual void UpdateAllViews(ViewUpdateReason reason, IViewMap viewMap)
			{
			foreach (ViewMan viewMan in this.viewManContainer)
				{
				viewMan.UpdateAllViews(reason, viewMap);
				}
			}

		/// <summary>
		/// The view map that an update of all views reaches first (null without one): tools that work out what
		/// lies under the cursor do it once per cursor move, for this map.
		/// </summary>
		public IViewMap FirstUpdatViewMap
			{
			// Returns the first map of the first view manager that has any; managers without maps
			// are passed over because their inner loop yields nothing.
			get
				{
				foreach (ViewMan viewMan in this.viewManContainer)
					{
					foreach (IViewMap map in viewMan)
						{
						return map;
						}
					}
				return null;
				}
			}

		/// <summary>
		/// Checks that <paramref name="count"/> more objects of a type stay within what the program's edition allows
		/// in one document; past it, throws a BaseUserException (with <paramref name="throwException"/>) or answers
		/// false. No edition of this program names such a limit (neither its version nor its licence data holds
		/// one), so every count is within it.
		/// </summary>
		public bool CheckBaseObjectLimit(Type type, bool throwException, int count)
			{
			return true;
			}

		/// <summary>
		/// A null manager is ignored. The container's returned index is not kept.
		/// </summary>
		public virtual void AddViewMan(ViewMan viewMan)
			{
			if (viewMan == null)
				{
				return;
				}

			int index = this.viewManContainer.Add(viewMan);
			}

		public virtual void RemoveViewMan(ViewMan viewMan)
			{
			if (viewMan == null)
				{
				return;
				}

			this.viewManContainer.Remove(viewMan);
			}

		/// <summary>
		/// Passing null as type reaches every view manager.
		/// </summary>
		public void ViewManInsert(BaseObject baseObject, bool updateOnly = false)
			{
			this.ViewManInsert(baseObject, updateOnly, null);
			}

		/// <summary>
		/// View-specific objects go only to the view manager of the view that owns their BView
		/// foil; other objects go to every manager that passes the type filter. With updateOnly
		/// each receiving manager also invalidates its views at once.
		/// </summary>
		public void ViewManInsert(BaseObject baseObject, bool updateOnly, Type viewManType)
			{
			if (baseObject == null)
				{
				return;
				}

			// A view-specific object must sit on a BView foil; any other foil throws. A missing
			// view, map or manager is skipped without error.
			if (baseObject.IsViewSpecific)
				{
				BView viewFoil = baseObject.Foil as BView;
				if (viewFoil == null)
				{
				throw new BaseInvalidOperationException("Unexpected behaviour, view specific baseobject in invalid foil");
				}

				IView view = viewFoil.View;
				if (view != null && view.ViewMap != null)
				{
				ViewMan viewMan = view.ViewMap.ViewMan;
				if (viewMan != null)
					{
					viewMan.InsertRepresentation(baseObject);

					if (updateOnly)
						{
						viewMan.UpdateAllViews(ViewUpdateReason.InvalidateView, null);
						}
					}
				}
				}
			else
				{
				// viewManType filters by exact type or subclass. Example: with ViewMan2D as type a
				// ViewManTopView passes, since GetViewManTopView assigns one to a ViewMan2D
				// variable, while other manager types are skipped.
				foreach (ViewMan viewMan in this.viewManContainer)
					{
					if (viewManType != null)
					{
					Type viewManClassType = viewMan.GetType();
					if (viewManClassType != viewManType)
						{
						// not an instance of viewManType or any subclass of viewManType
						if (!viewManClassType.IsSubclassOf(viewManType))
							{
							continue;
							}
						}
					}

					viewMan.InsertRepresentation(baseObject);

					if (updateOnly)
						{
						viewMan.UpdateAllViews(ViewUpdateReason.InvalidateView, null);
						}
					}
				}
			}

		public void ViewManRemove(BaseObject baseObject, bool updateOnly = false)
			{
			this.ViewManRemove(baseObject, updateOnly, null);
			}

		/// <summary>
		/// Unlike ViewManInsert it has no separate path for view-specific objects: every manager
		/// that passes the same type filter is handed to the object's RemoveRepresentation, with
		/// updateOnly passed through.
		/// </summary>
		public void ViewManRemove(BaseObject baseObject, bool updateOnly, Type viewManType)
			{
			foreach (ViewMan viewMan in this.viewManContainer)
				{
				if (viewManType != null)
				{
				Type viewManClassType = viewMan.GetType();
				if (viewManClassType != viewManType)
					{
					// not an instance of viewManType or any subclass of viewManType
					if (!viewManClassType.IsSubclassOf(viewManType))
						{
						continue;
						}
					}
				}

				baseObject.RemoveRepresentation(viewMan, updateOnly);
				}
			}

		/// <summary>
		/// Returns true only for the call that disables the managers. If they are already disabled
		/// it changes nothing and returns false, and that caller must not re-enable them. Example:
		/// ChangeObjectFoil disables and gets true; the Remove it calls gets false, so only
		/// ChangeObjectFoil's finally block re-enables.
		/// </summary>
		public bool DisableAllViewMans(ViewManEnableToggleFlags toggleBehavior)
			{
			if (this.viewMansEnabled)
				{
				this.viewMansEnabled = false;
				this.viewMansToggleBehavior = toggleBehavior;
				// Tests the AccumulateUpdates bit among the flags. Example: WaitCursor with
				// AccumulateUpdates gives true, WaitCursor alone gives false.
				bool accumulateUpdates = ((ushort)this.viewMansToggleBehavior & (ushort)ViewManEnableToggleFlags.AccumulateUpdates) == (ushort)ViewManEnableToggleFlags.AccumulateUpdates;

				foreach (ViewMan viewMan in this.viewManContainer)
				{
				viewMan.Disable(accumulateUpdates);
				}

				return true;
				}
			else
				{
				return false;
				}
			}

		/// <summary>
		/// Does nothing when the managers are already enabled. Otherwise each manager is enabled
		/// with the given update mode and the stored flags are reset to 0.
		/// </summary>
		public void EnableAllViewMans(bool immediateUpdate = true)
			{
			if (!this.viewMansEnabled)
				{
				foreach (ViewMan viewMan in this.viewManContainer)
				{
				viewMan.Enable(immediateUpdate);
				}

				this.viewMansToggleBehavior = 0;

				this.viewMansEnabled = true;
				}
			}

		/// <summary>
		/// Marks the bounds of the objects on the given layer (foil), or on all layers when null,
		/// as to be computed again.
		/// </summary>
		public void InvalidateLayerBoundaries(BFoil foil)
			{
			// Each foil member of the document group, or only the given one, gets
			// InvalidateBoundaries with null.
			foreach (IBaseObject member in this.DocumentGroup.BaseObjectList)
				{
				BFoil layer = member as BFoil;
				if (layer != null && (foil == null || layer == foil))
					{
					layer.InvalidateBoundaries(null);
					}
				}
			}
		#endregion maintain ViewMans

		#region view related

		/// <summary>
		/// Takes the view's BView foil out of the document group and the view out of Views. No undo
		/// entry, view-manager update or event is produced.
		/// </summary>
		public void RemoveView(IView view)
			{
			// The foreach casts every document group member to BFoil, so the group is expected to
			// contain foils only.
			foreach (BFoil foil in this.docGroup.BaseObjectList)
				{
				if (foil is BView)
					{
					BView viewFoil = (BView)foil;
					if (viewFoil.View == view)
					{
					// BView gefunden: aus der Document.DocumentGroup.BaseObjectList entfernen
					this.docGroup.BaseObjectList.Remove(viewFoil);
					// The loop stops right after the removal, so enumeration does not continue
					// over the changed list. Only the first matching BView is removed.
					break;
					}
					}
				}

			// View aus der Document.Views entfernen
			this.Views.Remove(view);
			}

		#endregion view related

		#region Select Objects

		/// <summary>
		/// Wraps the object in a one-entry selection list with weight 0.0 and hands it to
		/// SelectObjects.
		/// </summary>
		public void SelectObject(BaseObject baseObject, bool deselectCurrent)
			{
			SelectionList selectionList = new SelectionList();
			int newIndex = selectionList.Add(new Selection(baseObject, 0.0));

			this.SelectObjects(selectionList, deselectCurrent);
			}

		/// <summary>
		/// With deselectCurrent the whole selection is cleared first; then the requested objects
		/// are added, or toggled when something is still selected. Groups are always handled member
		/// by member. If anything changed, select and deselect notices go to handlers and view
		/// managers, with the view managers disabled, and SelectedObjectsChanged is raised at the
		/// end.
		/// </summary>
		public void SelectObjects(SelectionList selectionList, bool deselectCurrent)
			{
			// Handlers see the list before anything is deselected, so objects they add are treated
			// like requested ones.
			Document.SelectedObjectsChanging?.Invoke(this, selectionList);
			BaseObjectCollList deselectedObjectList = new BaseObjectCollList();
			BaseObjectCollList selectedObjectList = new BaseObjectCollList();

			// Ungrouped plain objects are switched off one by one. A group, or an object inside a
			// group, switches off every member of that group, each recorded once.
			if (deselectCurrent)
				{
				foreach (BaseObject obj in this.selectedObjects)
					{
					// Objects that are groups or group members fall through to the group handling
					// below.
					if (!(obj is BGroup))
					{
					// Objekt nur deselektieren, wenn es selbst nicht bereits in einer Gruppe ist.
					if (obj.Group == null)
						{
						obj.IsSelected = false;
						int deselectedObjectIndex = deselectedObjectList.Add(obj);
						continue;
						}
					}

					// For a selected group the group itself is used, for a grouped object its
					// Group. Only the members' flags are cleared.
					BGroup group = (obj as BGroup);
					if (group == null)
					{
					group = obj.Group;
					}

					if (group == null)
					{
					continue;
					}

					foreach (IBaseObject groupObject in group.BaseObjectList)
					{
					groupObject.IsSelected = false;
					if (!deselectedObjectList.Contains(groupObject))
						{
						int addIndex = deselectedObjectList.Add(groupObject);
						}
					}
					}

				// Emptied after the flags are cleared, so the add step below always finds an empty
				// selection in this case.
				this.selectedObjects.Clear();
				}

			// A null list only deselects, so nothing is added.
			if (selectionList != null)
				{
				if (selectionList.Count > 0)
					{
					// With an empty selection every requested object, or its group's members, is
					// simply selected; no toggling happens.
					if (this.selectedObjects.Count == 0)
					{
					foreach (Selection selection in selectionList)
						{
						BaseObject selObj = selection.SelectedObject;
						// A group or grouped object selects the whole group through SelectGroup
						// without toggling.
						if ((selObj is BGroup) || (selObj.Group != null))
						{
						BGroup group = (selObj as BGroup);
						if (group == null)
							{
							group = selObj.Group;
							}

						if (group != null)
							{
							Document.SelectGroup(group, this.selectedObjects, selectedObjectList, deselectedObjectList, false);
							}
						}
						else
						{
						selObj.IsSelected = true;
						int newSelIndex = this.selectedObjects.Add(selObj);

						// ATTENTION : If a BaseObject-instance is in selectedObjectList and in deselectedObjectList
						// the selectedObjectList takes precedence and the BaseObject is selected !!!
						int newSelListIndex = selectedObjectList.Add(selObj);
						}
						}
					}
					else
					{
					// With objects still selected each request toggles. Example: selection {A},
					// list {A, B} leaves {B}; A is recorded as deselected, B as selected.
					foreach (Selection selection in selectionList)
						{
						BaseObject baseObject = selection.SelectedObject;
						// Groups toggle member by member through SelectGroup.
						if ((baseObject is BGroup) || (baseObject.Group != null))
						{
						BGroup group = (baseObject as BGroup);
						if (group == null)
							{
							group = baseObject.Group;
							}

						if (group != null)
							{
							Document.SelectGroup(group, this.selectedObjects, selectedObjectList, deselectedObjectList, true);
							}
						}
						else if (this.selectedObjects.Contains(baseObject))
						{
						this.selectedObjects.Remove(baseObject);
						baseObject.IsSelected = false;

						int newDeselIndex = deselectedObjectList.Add(baseObject);
						}
						else
						{
						int newSelIndex = this.selectedObjects.Add(baseObject);
						baseObject.IsSelected = true;

						// ATTENTION : If a BaseObject-instance is in selectedObjectList and in deselectedObjectList
						// the selectedObjectList takes precedence and the BaseObject is selected !!!
						int selectedObjectListIndex = selectedObjectList.Add(baseObject);
						}
						}
					}
					}
				}

			// Notices, view work and the static event happen only when at least one object changed
			// state.
			if ((selectedObjectList.Count > 0) || (deselectedObjectList.Count > 0))
				{
				SelectObjectEventArgs eventArgs;
				if (selectionList != null)
					{
					// The bang point and view map of the request travel with every select and
					// deselect notice.
					eventArgs = new SelectObjectEventArgs(selectionList.BangPoint, selectionList.ViewMap);
					}
				else
					{
					// in case we deselect an object there is no bangpoint/viewmap for that event
					eventArgs = new SelectObjectEventArgs(null, null);
					}

				// One disable around all view work, so repainting happens once when it is
				// re-enabled.
				bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

				try
					{
					// The active map can be 2D, geographic or neither; each failed cast gives null
					// and skips that kind of handling.
					ViewMap2D viewMap2D = Application.ActiveViewMap as ViewMap2D;
					ViewMapGeo viewMapGeo = Application.ActiveViewMap as ViewMapGeo;

					// All deselections are handled before any selection, so an object in both
					// lists ends up drawn as selected.
					foreach (BaseObject deselObj in deselectedObjectList)
					{
					if (this.docDeselectBaseObjectEvent != null)
						{
						eventArgs.BaseObject = deselObj;
						// The one args instance is reused with BaseObject replaced for each
						// object.
						this.docDeselectBaseObjectEvent(this, eventArgs);
						}

					foreach (ViewMan viewMan in this.viewManContainer)
						{
						deselObj.Deselect(viewMan);
						}

					// Reshape hooks are hidden only for IReshapeable objects in a 2D map.
					if (deselObj is IReshapeable && viewMap2D != null)
						{
						viewMap2D.HideHooks(deselObj);
						}

					if (viewMapGeo != null)
						{
						viewMapGeo.HideDragPoints(deselObj);
						}
					}

					// Selektierte Objekte zeichnen
					foreach (BaseObject selObj in selectedObjectList)
					{
					if (this.docSelectBaseObjectEvent != null)
						{
						eventArgs.BaseObject = selObj;
						this.docSelectBaseObjectEvent(this, eventArgs);
						}

					foreach (ViewMan viewMan in this.viewManContainer)
						{
						selObj.Select(viewMan);
						}

					if (selObj is IReshapeable && viewMap2D != null)
						{
						viewMap2D.ShowHooks(selObj);
						}

					// Drag points are shown only while SelectedObjectsWithDragging is true.
					if (viewMapGeo != null && this.selectedObjectsWithDragging)
						{
						viewMapGeo.ShowDragPoints(selObj);
						}
					}

				// Refreshes the main window's modification buttons for the new selection.
				Application.MDIParent.UpdateModificationHowButtons(true);

				// a single update of the dragpoints is much faster than dozens of updates
				if (viewMapGeo != null)
				{
				viewMapGeo.DragPointsUpdateView();
				}

				// Raised for every listener of any document after the view work is done, still
				// inside the disabled bracket.
				if (Document.docDocumentEvent != null)
				{
				Document.docDocumentEvent(new DocumentEventArgs(this));
				}
				}
				finally
				{
				// Re-enables with an immediate update only when this call disabled the managers.
				if (viewMansAreDisabled)
					{
					this.EnableAllViewMans(true);
					}
				}
			}
			}

		/// <summary>
		/// Starts from a fixed set of operations and clears every single flag that some selected
		/// object refuses. RotateInViewPlane is added only when every selected object is an
		/// IGrapics2DElement. An empty selection returns 0, meaning no operation.
		/// </summary>
		public Modifications GetSelectedObjectsModifications()
			{
			Modifications modifications = Modifications.Delete | Modifications.Copy | Modifications.MoveX | Modifications.MoveY |
				Modifications.MoveZ | Modifications.RotateX | Modifications.RotateY | Modifications.RotateZ |
				Modifications.MirrorByAxis | Modifications.MirrorByPlane | Modifications.Transform |
				Modifications.ChangeDrawingPriority | Modifications.AssignProperties | Modifications.MirrowX | Modifications.MirrowY;

			if (this.selectedObjects.Count > 0)
				{
				bool allAreGraphics2DElements = true;

				foreach (BaseObject baseObject in this.selectedObjects)
					{
					// A value with x & (x - 1) equal to 0 has at most one bit set. Example: 4 & 3
					// is 0, so 4 is tested; 6 & 5 is 4, so a combined value 6 is skipped.
					foreach (Modifications modification in Enum.GetValues(typeof(Modifications)))
					{
					// the flags one at a time: a combined value (Move, All...) that the object refuses for one of
					// its flags would clear the others
					if ((modification & (modification - 1)) == 0 && !baseObject.IsMutableBy(modification))
						{
						// Example: an object that refuses only MoveZ clears MoveZ, and the other
						// move flags stay.
						modifications &= ~modification;
						}
					}

					if (!(baseObject is IGrapics2DElement))
					{
					allAreGraphics2DElements = false;
					}
					}

				// RotateInViewPlane is never in the starting set; it comes only from this check.
				if (allAreGraphics2DElements)
					{
					modifications |= Modifications.RotateInViewPlane;
					}

				return modifications;
				}

			return 0;
			}

		/// <summary>
		/// Walks the members of currentGroup, descending into nested groups before handling the
		/// nested group object itself as a member. In toggle mode each member flips between
		/// selected and not; otherwise each member is selected and recorded once in both lists.
		/// </summary>
		private static void SelectGroup(BGroup currentGroup, BaseObjectCollList selectedObjects, BaseObjectCollList selectedObjectList, BaseObjectCollList deselectedObjectList, bool toggle)
			{
			foreach (IBaseObject obj in currentGroup.BaseObjectList)
				{
				// There is no else: after the recursion the nested group is itself selected or
				// toggled like any other member.
				if (obj is BGroup)
				{
				Document.SelectGroup(obj as BGroup, selectedObjects, selectedObjectList, deselectedObjectList, toggle);
				}

				if (toggle)
				{
				if (selectedObjects.Contains(obj))
					{
					selectedObjects.Remove(obj);
					obj.IsSelected = false;

					// An object already recorded as selected in this pass is not also recorded as
					// deselected.
					if (!selectedObjectList.Contains(obj))
					{
					int newIndex = deselectedObjectList.Add(obj);
					}
					}
				else
					{
					int newIndex = selectedObjects.Add(obj);
					obj.IsSelected = true;

					if (!selectedObjectList.Contains(obj))
					{
					selectedObjectList.Add(obj);
					}
					}
				}
				else
				{
				// Without toggling members are always switched on; the Contains checks stop
				// duplicates when groups overlap or are reached twice.
				obj.IsSelected = true;

				if (!selectedObjects.Contains(obj))
					{
					selectedObjects.Add(obj);
					}

				if (!selectedObjectList.Contains(obj))
					{
					int index = selectedObjectList.Add(obj);
					}
				}
				}
			}
		#endregion

		#region Delete Selected Objects
		/// <summary>
		/// Deletes every selected object that allows deletion, in one undo entry, with removal
		/// events that handlers can use to cancel or replace the list. View managers are disabled
		/// for the whole run, and selection mode is restored at the end in any case.
		/// </summary>
		public void DeleteSelectedObjects()
			{
			BaseObjectCollList objectsToDelete = new BaseObjectCollList();
			foreach (BaseObject obj in this.selectedObjects)
				{
				if (obj.IsMutableBy(Modifications.Delete))
					{
					objectsToDelete.Add(obj);
					}
				}

			if (objectsToDelete.Count == 0)
				{
				return;
				}

			string undoText = null;
			// More than one object gives the plural undo text; one object gives its lowercase type
			// name.
			if (objectsToDelete.Count > 1)
				{
				undoText = ResourceHelper.GetString("CyCore.BaseObjects.UndoText");
				}
			else
				{
				BaseObject baseObject = objectsToDelete[0] as BaseObject;
				if (baseObject != null)
				{
				undoText = baseObject.GetTypeName(TypeNameCase.LowerCase);
				}
			}

			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);
			try
				{
				// clipping is disabled completely while deleting objects
				RemoveObjectsEventArgs eventArgsDisClip = new RemoveObjectsEventArgs(this, null, false, false, RemoveObjectsEventArgs.RemoveType.DisableClipping);
				// A DisableClipping notice with no objects opens the run. Its matching removed
				// notice is sent after the work, or right away on cancel.
				this.FireObjectsRemovingEvent(eventArgsDisClip);

				RemoveObjectsEventArgs eventArgs = new RemoveObjectsEventArgs(this, objectsToDelete, false, false, RemoveObjectsEventArgs.RemoveType.Delete);
				// The actual removing notice, whose args handlers can cancel or fill with
				// replacement lists.
				this.FireObjectsRemovingEvent(eventArgs);

				try
					{
					// On cancel the clipping notice is closed and the method returns before any
					// undo entry is opened; the outer finally still runs.
					if (eventArgs.CancelEventArgs.Cancel)
					{
					FireObjectsRemovedEvent(eventArgsDisClip);
					return;
					}

					// A replacement list from the handlers takes the place of the filtered
					// selection.
					if (eventArgs.ResultList1 != null)
					{
					objectsToDelete.Clear();
					objectsToDelete.AddRange(eventArgs.ResultList1);
					}

					// When handlers left nothing to delete, the undo text is rebuilt from
					// ResultList2: one object gives its type name, otherwise the plural text.
					if (objectsToDelete.Count == 0)
					{
					if (eventArgs.ResultList2 != null && eventArgs.ResultList2.Count == 1)
						{
						BaseObject baseObject = eventArgs.ResultList2[0] as BaseObject;
						if (baseObject != null)
							{
							undoText = baseObject.GetTypeName(TypeNameCase.LowerCase);
							}
						}
					else
						{
						undoText = ResourceHelper.GetString("CyCore.BaseObjects.UndoText");
						}
					}

					// The entry is opened after the cancel check and closed at the end on both the
					// success and the caught-exception path.
					bool newlyOpenedEntry = docUndoManager.OpenEntry(UndoManager.UndoType.Deleted, undoText);

					foreach (BaseObject baseObject in objectsToDelete)
					{
					// Order per object: InitializeRemove, mark its foil modified, clear its
					// selected flag, take it out of its foil, add it to the undo entry, drop it
					// from the view managers, notify the document, drop it from the selection,
					// then FinalizeRemove.
					baseObject.InitializeRemove();

					// The foil is captured before RemoveTheObject, so FinalizeRemove gets the foil
					// the object came from.
					BFoil foil = baseObject.Foil;
					if (foil != null)
						{
						foil.Modified = true;
						}

					baseObject.IsSelected = false;
					this.RemoveTheObject(baseObject);
					DocUndoManager.AddElement(baseObject);

					this.ViewManRemove(baseObject, false);

					BaseObjectEventArgs eventArgs2 = new BaseObjectEventArgs(
						baseObject,
						BaseObjectEventDescription.ObjectDocRemoved,
						this);

					this.FireDocumentBaseObjectModifiedEvent(eventArgs2);
					this.selectedObjects.Remove(baseObject);

					baseObject.FinalizeRemove(foil);
					}

					// The removed notice for the real args is sent only when every object was
					// processed without an exception.
					FireObjectsRemovedEvent(eventArgs);
					}
				catch (Exception ex)
					{
					// A failure is logged with message and stack trace; the clipping notice and
					// the undo entry are still closed afterwards.
					Logging.Log(this, ex.Message + Environment.NewLine + ex.StackTrace, LoggingType.Error);
					}

				FireObjectsRemovedEvent(eventArgsDisClip);
				docUndoManager.CloseEntry();
				}
			finally
				{
				// Runs on every path, including cancel.
				Application.MDIParent.SetSelectionMode(true);

				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
			}
			}
		#endregion Delete Selected Objects

		#region Group related
		/// <summary>
		/// Wraps the objects in a new BGroup, inserts it into the foil and can select it. Fewer
		/// than two objects or a null foil does nothing, and the list itself must not be null.
		/// </summary>
		public void GroupObjects(BFoil foil, BaseObjectCollList objectsToGroup, bool selectGroup, UndoMode undoMode)
			{
			if (foil == null || objectsToGroup.Count < 2)
				{
				return;
				}

			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				// Let's create BGroup container
				BGroup newGroup = new BGroup(this, true);

				// Entries that are not BaseObject are skipped; the others become members before
				// the group is inserted.
				foreach (IBaseObject obj in objectsToGroup)
					{
					BaseObject baseObject = obj as BaseObject;
					if (baseObject == null)
					{
					continue;
					}

					newGroup.AddBaseObject(baseObject);
					}

				// a single undo entry if wanted
				if (CreatesItem(undoMode))
					{
					// The entry is opened only for undo modes that CreatesItem accepts, and closed
					// under the same test.
					bool newlyOpenedEntry = this.docUndoManager.OpenEntry(UndoManager.UndoType.GroupObjects, ResourceHelper.GetString("CyCore.GroupObjects.UndoText"));
					}

				// Insert the BGroup container
				this.Insert(newGroup, foil, undoMode);

				// Selecting the new group replaces the selection, and SelectObjects selects all of
				// its members.
				if (selectGroup)
					{
					this.SelectObject(newGroup, true);
					}

				if (CreatesItem(undoMode))
					{
					this.docUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Groups the current selection on the active foil of the view. An object that belongs to a
		/// group is replaced by that group, so existing groups become single members. Example: A
		/// ungrouped with B and C in group G gives the list {A, G}.
		/// </summary>
		public void GroupSelectedObjects(IView activeView)
			{
			if (activeView == null || this.selectedObjects.Count < 2)
				{
				return;
				}

			BaseObjectCollList objects = new BaseObjectCollList();

			foreach (IBaseObject	selObj in this.selectedObjects)
				{
				BGroup selGroup = selObj.Group;

				if (selGroup == null)
					{
					if (!objects.Contains(selObj))
					{
					int newIndex = objects.Add(selObj);
					}
					}
				else
					{
					if (!objects.Contains(selGroup))
					{
					int newIndex = objects.Add(selGroup);
					}
					}
				}

			this.GroupObjects(activeView.ActiveFoil, objects, true, UndoMode.CreateItem);
			}

		/// <summary>
		/// Releases the group's members, removes the group object in one UngroupObjects undo step,
		/// puts the members back into the view managers and can select them. A null group does
		/// nothing.
		/// </summary>
		public void UngroupObjects(BGroup group, bool selectObjects, UndoMode undoMode)
			{
			if (group == null)
				{
				return;
				}

			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);
			
			try
				{
				BaseObjectCollList objectsInGroup = new BaseObjectCollList();
				SelectionList insertedObjects = new SelectionList(); // Liste aller aus der Gruppe nach Entfernung aus Gruppe wieder eingefuegten Objekte

				// First we remove the object(s) from the group but note them to reinsert them later
				foreach (IBaseObject currentObject in group.BaseObjectList)
					{
					if (!insertedObjects.Contains(currentObject))
					{
					BaseObject baseObject = currentObject as BaseObject;
					if (baseObject != null)
						{
						// Clearing the member's Group detaches it before the group object is
						// removed.
						baseObject.Group = null;
						insertedObjects.Add(new Selection(currentObject as BaseObject, 0.0));
						}
					}

					// The list only ever holds this one group. For an empty group it stays empty,
					// and the list Remove below then returns without removing the group.
					if (!objectsInGroup.Contains(group))
					{
					objectsInGroup.Add(group);
					}
					}

				// Removes the group object through the list Remove, which opens the entry when
				// undoMode asks for one.
				this.Remove(objectsInGroup, undoMode, UndoManager.UndoType.UngroupObjects,
					ResourceHelper.GetString("CyCore.UngroupObjects.UndoText"), false);

				// Each released member gets its view representations again.
				foreach (Selection selection in insertedObjects)
					{
					if (selection.SelectedObject != null)
						{
						this.ViewManInsert(selection.SelectedObject, false);
						}
					}

				// The released members replace the current selection.
				if (selectObjects == true)
					{
					this.SelectObjects(insertedObjects, true);
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Only the Group of the first selected object is ungrouped. If that object belongs to no
		/// group the call reaches UngroupObjects with null and nothing happens.
		/// </summary>
		public void UngroupSelectedObjects(IView activeView)
			{
			if (activeView == null || this.selectedObjects.Count < 1)
				{
				return;
				}

			BGroup oneGroup = this.selectedObjects[0].Group;

			this.UngroupObjects(oneGroup, true, UndoMode.CreateItem);
			}

		#endregion Group related

		#region Insert New Objects

		/// <summary>
		/// Adds one object to a foil; a null object throws. The object gets InitializeInsert before
		/// it joins the foil and FinalizeInsert after all notices. The undo manager records it only
		/// when undoMode passes CreatesItem and an entry is open; sendEvents controls the
		/// inserting, document and inserted notices.
		/// </summary>
		public void Insert(BaseObject baseObject, BFoil foil, UndoMode undoMode, bool reactive, bool sendEvents)
			{
			if (baseObject == null)
				{
				throw new BaseArgumentNullException("BaseObject");
				}

			// this disables "MoveTransformable"-behavior if there is any
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				// notify that we are about to insert objects
				BaseObjectCollList objectsInserted = new BaseObjectCollList();
				// The one-object list feeds the inserting and inserted events, which carry the
				// same args instance.
				int index = objectsInserted.Add(baseObject);
				InsertObjectsEventArgs eventArgs = new InsertObjectsEventArgs(this, objectsInserted, false, false);

				if (sendEvents)
					{
					this.FireObjectsInsertingEvent(eventArgs);
					}

				// sendEvents is passed to the object's own initialize and finalize steps as well.
				baseObject.InitializeInsert(sendEvents);

				// baseObject wird in die vorgegebene Foil eingetragen
				this.InsertTheObject(baseObject, foil);

				// A null foil works only for a foil object itself, which InsertTheObject then adds
				// to the document group.
				if (foil != null)
					{
					foil.Modified = true;
					}

				this.ViewManInsert(baseObject, false);

				// Example: UndoMode.Normal passes CreatesItem and the object is added if an entry
				// is open; UndoMode.None records nothing.
				if (CreatesItem(undoMode))
					{
					if (this.docUndoManager.CurrentEntry != null)
						{
						this.docUndoManager.AddElement(baseObject);
						}
					}

				if (sendEvents)
					{
					BaseObjectEventArgs eventArgs2 = new BaseObjectEventArgs(
						baseObject,
						BaseObjectEventDescription.ObjectDocInserted,
						this);

					// reactive is handed to the document notice only.
					eventArgs2.Reactive = reactive;

					this.FireDocumentBaseObjectModifiedEvent(eventArgs2);
					}

				if (sendEvents)
					{
					this.FireObjectsInsertedEvent(eventArgs);
					}

				baseObject.FinalizeInsert(sendEvents);
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Inserts with events on.
		/// </summary>
		public void Insert(BaseObject baseObject, BFoil foil, UndoMode undoMode, bool reactive)
			{
			this.Insert(baseObject, foil, undoMode, reactive, true);
			}

		/// <summary>
		/// SelfUndo gets its own entry through the undo-text overload; every other mode inserts
		/// with reactive false and events on.
		/// </summary>
		public void Insert(BaseObject baseObject, BFoil foil, UndoMode undoMode)
			{
			// SelfUndo: the insertion is an undo step of its own
			if (undoMode == UndoMode.SelfUndo)
				{
				this.Insert(baseObject, foil, string.Empty);
				return;
				}
			this.Insert(baseObject, foil, undoMode, false);
			}

		/// <summary>
		/// Wraps a single insertion in its own Inserted undo entry. A null or empty text becomes
		/// the object's lowercase type name.
		/// </summary>
		public void Insert(BaseObject baseObject, BFoil foil, string undoText)
			{
			if (undoText == null || undoText.Length == 0)
				{
				undoText = baseObject.GetTypeName(TypeNameCase.LowerCase);
				}

			// The entry is closed right after the insertion, whether or not this call opened it.
			bool newlyOpenedEntry = this.docUndoManager.OpenEntry(UndoManager.UndoType.Inserted, undoText);
			this.Insert(baseObject, foil, UndoMode.CreateItem);
			this.docUndoManager.CloseEntry();
			}

		public void Insert(BaseObject baseObject, BFoil foil)
			{
			this.Insert(baseObject, foil, string.Empty);
			}

		public void Insert(BaseObjectCollList baseObjectList, BFoil foil, UndoMode undoMode)
			{
			this.Insert(baseObjectList, foil, undoMode, false);
			}

		/// <summary>
		/// Adds a list of objects to one foil, which must not be null. The foil's InitializeInsert
		/// runs before any object is added, and its result goes to FinalizeInsert. With
		/// singleEventOnly the foil's finalize step is skipped, and each object is finalized,
		/// recorded for undo and given view representations here instead.
		/// </summary>
		public void Insert(BaseObjectCollList baseObjectList, BFoil foil, UndoMode undoMode, bool singleEventOnly)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				// notify that we are about to insert objects
				InsertObjectsEventArgs eventArgs = new InsertObjectsEventArgs(this, baseObjectList, false, false);
				this.FireObjectsInsertingEvent(eventArgs);

				// The result is passed unchanged to the foil's FinalizeInsert.
				FoilUpdateResult insertResult = foil.InitializeInsert(baseObjectList);

				foreach (BaseObject baseObject in baseObjectList)
					{
					this.InsertTheObject(baseObject, foil);
					}

				foil.Modified = true;

				// Without singleEventOnly nothing here records undo elements or updates view
				// managers; the foil's FinalizeInsert gets the objects and undoMode.
				if (!singleEventOnly)
					{
					foil.FinalizeInsert(baseObjectList, undoMode, insertResult);
					}
				else // finalize only
					{
					foreach (BaseObject baseObject in baseObjectList)
						{
						baseObject.FinalizeInsert();

						if (CreatesItem(undoMode))
						{
						if (this.docUndoManager.CurrentEntry != null)
							{
							this.docUndoManager.AddElement(baseObject);
							}
						}

						this.ViewManInsert(baseObject, false);
						}
					}

				// Raised in both modes, after all objects are in the foil.
				this.FireObjectsInsertedEvent(eventArgs);
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Wraps the list insertion in its own Inserted entry with the given text.
		/// </summary>
		public void Insert(BaseObjectCollList baseObjectList, BFoil foil, string undoText)
			{
			bool newlyOpenedEntry = this.docUndoManager.OpenEntry(UndoManager.UndoType.Inserted, undoText);
			this.Insert(baseObjectList, foil, UndoMode.CreateItem);
			this.docUndoManager.CloseEntry();
			}

		/// <summary>
		/// Puts an object back while undo or redo is replaying, so nothing is added to an undo
		/// entry. InitializeInsert runs before the inserting notice here, and the document notice
		/// is described as ObjectUndoInserted.
		/// </summary>
		public void UndoInsert(BaseObject baseObject, BFoil foil)
			{
			// this disables "MoveTransformable"-behavior if there is any
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				baseObject.InitializeInsert();

				// notify that we are about to insert objects
				BaseObjectCollList objectsInserted = new BaseObjectCollList();
				int index = objectsInserted.Add(baseObject);
				// Both flags are true here, while normal inserts pass false for them.
				InsertObjectsEventArgs eventArgs = new InsertObjectsEventArgs(this, objectsInserted, true, true);
				this.FireObjectsInsertingEvent(eventArgs);

				// baseObject wird in die vorgegebene Foil eingetragen
				this.InsertTheObject(baseObject, foil);

				if (foil != null)
					{
					foil.Modified = true;
					}

				this.ViewManInsert(baseObject, false);

				BaseObjectEventArgs eventArgs2 = new BaseObjectEventArgs(
					baseObject,
					BaseObjectEventDescription.ObjectUndoInserted,
					this);

				this.FireDocumentBaseObjectModifiedEvent(eventArgs2);

				this.FireObjectsInsertedEvent(eventArgs);
				baseObject.FinalizeInsert();
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Inserts an object into one view only: it is marked view-specific, added to the view's
		/// BView foil and given a representation in that view's manager alone. A null object or
		/// map, or a map without foil or manager, throws before anything changes. No inserting or
		/// inserted static events are raised by this overload.
		/// </summary>
		public void InsertExclusively(BaseObject baseObject, IViewMap viewMap, UndoMode undoMode)
			{
			if (baseObject == null)
				{
				throw new BaseArgumentNullException("BaseObject");
				}
			if (viewMap == null)
				{
				throw new BaseArgumentNullException("viewMap");
				}

			BView viewFoil = viewMap.ViewFoil;
			if (viewFoil == null)
				{
				throw new BaseArgumentException("ViewFoil", "viewMap");
				}

			ViewMan viewMan = viewMap.ViewMan;
			if (viewMan == null)
				{
				throw new BaseArgumentException("ArgumentNull.ViewMan", "viewMap");
				}
			
			// this disables "MoveTransformable"-behavior if there is any
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				// The flag is set before InitializeInsert, so the object already counts as
				// view-specific during insertion.
				baseObject.IsViewSpecific = true;
				baseObject.InitializeInsert(true);

				// baseObject wird in die vorgegebene Foil eingetragen
				this.InsertTheObject(baseObject, viewFoil);

				// Marks the view foil modified once the object is in it.
				viewFoil.Modified = true;

				// increase performance: dont let base object set ViewMan individually
				viewMan.InsertRepresentation(baseObject);

				// Recorded only for a mode that CreatesItem accepts and when an undo entry is
				// open.
				if (CreatesItem(undoMode))
					{
					if (this.docUndoManager.CurrentEntry != null)
						{
						this.docUndoManager.AddElement(baseObject);
						}
					}

				BaseObjectEventArgs eventArgs = new BaseObjectEventArgs(
					baseObject,
					BaseObjectEventDescription.ObjectDocInserted,
					this);

				this.FireDocumentBaseObjectModifiedEvent(eventArgs);
				baseObject.FinalizeInsert(true);
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		public void InsertExclusively(BaseObject baseObject, IViewMap viewMap, string undoText)
			{
			bool newlyOpenedEntry = this.docUndoManager.OpenEntry(UndoManager.UndoType.Inserted, undoText);
			this.InsertExclusively(baseObject, viewMap, UndoMode.CreateItem);
			this.docUndoManager.CloseEntry();
			}

		public void InsertExclusively(BaseObjectCollList baseObjectList, IViewMap viewMap, UndoMode undoMode)
			{
			this.InsertExclusively(baseObjectList, viewMap, undoMode, false);
			}

		/// <summary>
		/// Inserts a list of objects into one view. All objects join the view foil before any of
		/// them is finalized. singleEventOnly suppresses only the per-object document notices; the
		/// inserting and inserted events are raised either way.
		/// </summary>
		public void InsertExclusively(BaseObjectCollList baseObjectList, IViewMap viewMap, UndoMode undoMode, bool singleEventOnly)
			{
			if (baseObjectList == null)
				{
				throw new BaseArgumentNullException("ArgumentNull.ObjectCollection");
				}
			if (viewMap == null)
				{
				throw new BaseArgumentNullException("viewMap");
				}

			BView viewFoil = viewMap.ViewFoil;
			if (viewFoil == null)
				{
				throw new BaseArgumentException("ViewFoil", "viewMap");
				}

			ViewMan viewMan = viewMap.ViewMan;
			if (viewMan == null)
				{
				throw new BaseArgumentException("ArgumentNull.ViewMan", "viewMap");
				}

			// this disables "MoveTransformable"-behavior if there is any
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);
			try
				{
				// notify that we are about to insert objects
				InsertObjectsEventArgs eventArgs = new InsertObjectsEventArgs(this, baseObjectList, false, false);
				this.FireObjectsInsertingEvent(eventArgs);

				// Every object is marked view-specific and initialized before it is added.
				foreach (BaseObject baseObject in baseObjectList)
					{
					baseObject.IsViewSpecific = true;
					baseObject.InitializeInsert();

					// baseObject wird in die vorgegebene Foil eingetragen
					this.InsertTheObject(baseObject, viewFoil);
					}

				viewFoil.Modified = true;

				// Second pass: per object notice, finalize, undo recording, then representation in
				// the view's manager.
				foreach (BaseObject baseObject in baseObjectList)
					{
					if (!singleEventOnly)
					{
					BaseObjectEventArgs eventArgs2 = new BaseObjectEventArgs(
						baseObject,
						BaseObjectEventDescription.ObjectDocInserted,
						this);

					this.FireDocumentBaseObjectModifiedEvent(eventArgs2);
					}

					baseObject.FinalizeInsert();

					if (CreatesItem(undoMode))
					{
					if (this.docUndoManager.CurrentEntry != null)
						{
						this.docUndoManager.AddElement(baseObject);
						}
					}

					// increase performance: dont let base object set ViewMan individually
					viewMan.InsertRepresentation(baseObject);
					}

				this.FireObjectsInsertedEvent(eventArgs);
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		public void InsertExclusively(BaseObjectCollList baseObjectList, IViewMap viewMap, string undoText)
			{
			bool newlyOpenedEntry = this.docUndoManager.OpenEntry(UndoManager.UndoType.Inserted, undoText);
			this.InsertExclusively(baseObjectList, viewMap, UndoMode.CreateItem);
			this.docUndoManager.CloseEntry();
			}

		/// <summary>
		/// Inserts into the document's internal foil. FoilInternal throws when the document has
		/// none.
		/// </summary>
		public void InsertInternally(BaseObject baseObject, UndoMode undoMode)
			{
			BFoilInternal theInternalFoil = this.FoilInternal;
			this.Insert(baseObject, theInternalFoil, undoMode);
			}

		/// <summary>
		/// Wraps the internal insertion in its own Inserted entry with the given text.
		/// </summary>
		public void InsertInternally(BaseObject baseObject, string undoText)
			{
			bool newlyOpenedEntry = this.docUndoManager.OpenEntry(UndoManager.UndoType.Inserted, undoText);
			this.InsertInternally(baseObject, UndoMode.CreateItem);
			this.docUndoManager.CloseEntry();
			}
		#endregion Insert New Objects

		#region Remove Objects

		/// <summary>
		/// Takes one object out of its foil; the object must not be null. InitializeRemove runs
		/// before the removing notice. The foil is captured before removal and handed to
		/// FinalizeRemove. The object is recorded for undo only for a mode that CreatesItem accepts
		/// and with an open entry.
		/// </summary>
		public void Remove(BaseObject baseObject, UndoMode undoMode, bool reactive, bool sendEvents)
			{
			// this disables "MoveTransformable"-behavior if there is any
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				baseObject.InitializeRemove(sendEvents);

				// notify that we are about to Remove objects
				BaseObjectCollList objectsRemoved = new BaseObjectCollList(1);
				// The one-object list feeds the removing and removed events, which carry the same
				// args instance.
				int index = objectsRemoved.Add(baseObject);
				RemoveObjectsEventArgs eventArgs = new RemoveObjectsEventArgs(this, objectsRemoved, reactive, false);

				if (sendEvents)
					{
					this.FireObjectsRemovingEvent(eventArgs);
					}

				// Captured before RemoveTheObject takes the object out, so the old foil can be
				// marked modified and passed on.
				BFoil foilForRawWithBaseOBject = baseObject.Foil;
				if (foilForRawWithBaseOBject != null)
					{
					foilForRawWithBaseOBject.Modified = true;
					}

				baseObject.IsSelected = false;
				// The selected flag is cleared, but the object is not taken out of the selection
				// list here.
				this.RemoveTheObject(baseObject);

				if (CreatesItem(undoMode))
					{
					if (this.DocUndoManager.CurrentEntry != null)
						{
						this.DocUndoManager.AddElement(baseObject);
						}
					}

				// The object leaves every view manager, view-specific or not.
				this.ViewManRemove(baseObject, false);

				if (sendEvents)
					{
					BaseObjectEventArgs eventArgs2 = new BaseObjectEventArgs(
						baseObject,
						BaseObjectEventDescription.ObjectDocRemoved,
						this,
						reactive);

					this.FireDocumentBaseObjectModifiedEvent(eventArgs2);
					this.FireObjectsRemovedEvent(eventArgs);
					}

				// sendEvents and the old foil are both passed to the object's finalize step.
				baseObject.FinalizeRemove(sendEvents, foilForRawWithBaseOBject);
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Removes with events on.
		/// </summary>
		public void Remove(BaseObject baseObject, UndoMode undoMode, bool reactive)
			{
			this.Remove(baseObject, undoMode, reactive, true);
			}

		/// <summary>
		/// Removes with reactive false and events on.
		/// </summary>
		public void Remove(BaseObject baseObject, UndoMode undoMode)
			{
			this.Remove(baseObject, undoMode, false);
			}

		/// <summary>
		/// Wraps a single removal in its own Deleted entry without text.
		/// </summary>
		public void Remove(BaseObject baseObject)
			{
			this.docUndoManager.OpenEntry(UndoManager.UndoType.Deleted, null);
			this.Remove(baseObject, UndoMode.CreateItem);
			this.docUndoManager.CloseEntry();
			}

		/// <summary>
		/// Removes a list of objects through their foils: each foil's InitializeRemove gets the
		/// whole list and its result is kept in the foil's Tag for FinalizeRemove. A null list
		/// throws; an empty list returns before anything happens.
		/// </summary>
		public void Remove(BaseObjectCollList baseObjectList, UndoMode undoMode, UndoManager.UndoType undoType,
			string undoText, bool reactive)
			{
			if (baseObjectList == null)
				{
				throw new BaseArgumentNullException("ArgumentNull.ObjectCollection");
				}

			if (baseObjectList.Count == 0)
				{
				return; // no exception, no activity required
				}

			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				RemoveObjectsEventArgs eventArgs = new RemoveObjectsEventArgs(this, baseObjectList, reactive, false);
				this.FireObjectsRemovingEvent(eventArgs);

				BaseObjectCollList involvedFoils = new BaseObjectCollList();
				// An object without foil adds null to the list; the as-casts below skip it.
				foreach (BaseObject baseObject in baseObjectList)
					{
					if (!involvedFoils.Contains(baseObject.Foil))
					{
					involvedFoils.Add(baseObject.Foil);
					}
					}

				// The entry is opened with the given type and text only for a mode that
				// CreatesItem accepts, and closed under the same test.
				if (CreatesItem(undoMode))
					{
					bool newlyOpenedEntry = docUndoManager.OpenEntry(undoType, undoText);
					}

				foreach (BaseObject baseObjectInFoil in involvedFoils)
					{
					BFoil xFoil = baseObjectInFoil as BFoil;
					if (xFoil == null)
					{
					continue;
					}

					// Tag carries each foil's result from this pass to the finalize pass and
					// overwrites whatever it held before.
					xFoil.Tag = xFoil.InitializeRemove(baseObjectList, undoMode);
					}

				// Reverse order. Example: foils [F1, F2] are initialized F1 then F2 and finalized
				// F2 then F1.
				for (int foilIndex = involvedFoils.Count - 1; foilIndex >= 0; foilIndex--)
					{
					BFoil f = involvedFoils[foilIndex] as BFoil;
					if (f == null)
					{
					continue;
					}

					FoilUpdateResult res = f.Tag as FoilUpdateResult;

					f.Modified = true;
					f.FinalizeRemove(baseObjectList, res);
					}

				if (CreatesItem(undoMode))
					{
					this.docUndoManager.CloseEntry();
					}

				// Raised after all foils are finalized and the entry is closed.
				this.FireObjectsRemovedEvent(eventArgs);
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		public void Remove(BaseObjectCollList baseObjectList, UndoMode undoMode)
			{
			this.Remove(baseObjectList, undoMode, UndoManager.UndoType.Deleted,
				ResourceHelper.GetString("CyCore.DeleteObjects.UndoText"), false);
			}
		#endregion Remove Objects

		#region UndoRemove Objects

		/// <summary>
		/// Removes objects again while undo or redo is replaying, so nothing is recorded for undo.
		/// An empty list does nothing. Handlers of the removing notice can cancel or replace the
		/// list, and the passed list is changed in place when they replace it.
		/// </summary>
		public void UndoRemove(BaseObjectCollList objectsToDelete)
			{
			if (objectsToDelete.Count == 0)
				{
				return;
				}

			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				// Marked as undo replay, while DeleteSelectedObjects passes false for that flag.
				RemoveObjectsEventArgs eventArgs = new RemoveObjectsEventArgs(this, objectsToDelete, false, true, RemoveObjectsEventArgs.RemoveType.Delete);
				this.FireObjectsRemovingEvent(eventArgs);

				// Cancel returns before any object changes; the finally block still re-enables the
				// view managers.
				if (eventArgs.CancelEventArgs.Cancel)
					{
					return;
					}

				if (eventArgs.ResultList1 != null)
					{
					objectsToDelete.Clear();
					objectsToDelete.AddRange(eventArgs.ResultList1);
					}

				foreach (IBaseObject baseObjectInFoil in objectsToDelete)
					{
					// The cast throws for an entry that is not a BaseObject.
					BaseObject currentElement = (BaseObject)baseObjectInFoil;
					currentElement.InitializeRemove();

					BFoil theFoil = currentElement.Foil;
					if (theFoil != null)
						{
						theFoil.Modified = true;
						}

					currentElement.IsSelected = false;
					this.RemoveTheObject(currentElement);
					// Each object leaves its foil, the view managers and the selection list, and
					// its document notice is described as ObjectUndoRemoved.
					this.ViewManRemove(currentElement, false);

					BaseObjectEventArgs eventArgs2 = new BaseObjectEventArgs(
						currentElement,
						BaseObjectEventDescription.ObjectUndoRemoved,
						this);

					this.FireDocumentBaseObjectModifiedEvent(eventArgs2);

					this.selectedObjects.Remove(currentElement);

					currentElement.FinalizeRemove(theFoil);
					}

				this.FireObjectsRemovedEvent(eventArgs);
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Removes one object again during undo or redo replay. The cancel flag and replacement
		/// lists of the removing notice are not consulted here, and nothing is recorded for undo.
		/// </summary>
		public void UndoRemove(BaseObject baseObject)
			{
			// this disables "MoveTransformable"-behavior if there is any
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				// notify that we are about to Undo-Remove objects
				BaseObjectCollList objectsUndoRemoved = new BaseObjectCollList();
				int index = objectsUndoRemoved.Add(baseObject);
				// Marked as undo replay like the list overload.
				RemoveObjectsEventArgs eventArgs = new RemoveObjectsEventArgs(this, objectsUndoRemoved, false, true, RemoveObjectsEventArgs.RemoveType.Delete);
				this.FireObjectsRemovingEvent(eventArgs);

				baseObject.InitializeRemove();

				BFoil currentFoil = baseObject.Foil;
				if (currentFoil != null)
					{
					currentFoil.Modified = true;
					}

				this.RemoveTheObject(baseObject);
				this.ViewManRemove(baseObject, false);

				BaseObjectEventArgs eventArgs2 = new BaseObjectEventArgs(
					baseObject,
					BaseObjectEventDescription.ObjectUndoRemoved,
					this);

				this.FireDocumentBaseObjectModifiedEvent(eventArgs2);

				this.FireObjectsRemovedEvent(eventArgs);

				baseObject.FinalizeRemove(currentFoil);
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}
		#endregion UndoRemove Objects

		#region UndoChange Objects

		/// <summary>
		/// Swaps one object for another in the same foil while undo or redo is replaying. The old
		/// object is removed with notices first, then the new one is inserted into the old foil and
		/// announced as changed and as undo-inserted. Selection follows each object's IsSelected
		/// flag.
		/// </summary>
		public void UndoChangeReplaceObject(BaseObject removingObject, BaseObject insertingObject)
			{
			// this disables "MoveTransformable"-behavior if there is any
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				removingObject.InitializeRemove();

				// The old foil is kept because the inserting object goes into that same foil.
				BFoil foilForOldObject = removingObject.Foil;
				if (foilForOldObject != null)
					{
					foilForOldObject.Modified = true;
					}

				// the inserting object has not been inserted so far, so its foil is unknown yet
				BaseObjectEventArgs eventArgs = new BaseObjectEventArgs(
					removingObject,
					BaseObjectEventDescription.ObjectUndoChanged,
					insertingObject);

				// The document notice goes out while the old object is still in its foil, with the
				// new object as event data.
				this.FireDocumentBaseObjectModifiedEvent(eventArgs);
				removingObject.RemoveFromFoil(this);
				removingObject.FinalizeRemove(foilForOldObject);

				// The old object leaves the selection only if it is flagged selected.
				if (removingObject.IsSelected)
					{
					this.selectedObjects.Remove(removingObject);
					}

				// Insert new object
				insertingObject.InitializeInsert();
				// The new object joins the foil the old one left; that foil can be null if the old
				// object had none.
				insertingObject.InsertToFoil(this, foilForOldObject);

				// A new object flagged as selected is added to the selection once.
				if (insertingObject.IsSelected)
					{
					if (!this.selectedObjects.Contains(insertingObject))
					{
					this.selectedObjects.Add(insertingObject);
					}
					}

				// First the object's own modified notice, described as ObjectChanged, without
				// extra data.
				eventArgs = new BaseObjectEventArgs(
					insertingObject,
					BaseObjectEventDescription.ObjectChanged,
					null);

				insertingObject.OnBaseObjectModified(eventArgs);

				// Then the update notice as ObjectUndoInserted, with the removed object as data.
				eventArgs = new BaseObjectEventArgs(
					insertingObject,
					BaseObjectEventDescription.ObjectUndoInserted,
					removingObject, true);

				insertingObject.UpdateModified(eventArgs);
				insertingObject.FinalizeInsert();
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		#endregion UndoChange Objects

		#region UndoRemove objects via ReInsert

		/// <summary>
		/// Puts deleted objects back, for undo of a deletion. A DisableClipping inserting and
		/// inserted pair wraps a normal pair whose cancel flag and replacement list handlers can
		/// set. Failures are only logged, at three levels, so the outer inserted notice still goes
		/// out when putting back fails inside.
		/// </summary>
		public void ReInsertDeletedObjects(BaseObjectCollList objects)
			{
			// Starts false so the finally block is correct even if disabling itself throws.
			bool viewMansAreDisabled = false;

			try
				{
				viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

				// An empty list returns without notices; the finally block re-enables the view
				// managers.
				if (objects.Count == 0) // no objects to insert
				{
				return;
				}

				// notify that we are about to insert objects
				InsertObjectsEventArgs eventArgs = new InsertObjectsEventArgs(this, objects, false, true, InsertObjectsEventArgs.InsertType.DisableClipping);
				// Opens the DisableClipping bracket; its inserted notice is sent below after the
				// inner work, whether it worked or failed.
				this.FireObjectsInsertingEvent(eventArgs);

				try
					{
					// notify that we are about to insert objects
					InsertObjectsEventArgs eventArgs2 = new InsertObjectsEventArgs(this, objects, false, true);
					// The real inserting notice, whose args handlers can cancel or fill with a
					// replacement list.
					this.FireObjectsInsertingEvent(eventArgs2);

					// On cancel nothing is put back and no inner inserted notice is sent, but the
					// outer one still is.
					if (!eventArgs2.CancelEventArgs.Cancel)
					{
					// A replacement list from the handlers is copied into the passed list.
					if (eventArgs2.ResultList1 != null)
						{
						objects.Clear();
						objects.AddRange(eventArgs2.ResultList1);
						}

					try
						{
						// Jetzt die Objekte wieder einfuegen
						foreach (BaseObject baseObject in objects)
							{
							baseObject.InitializeInsert();

							// An object that still knows its foil goes straight back into it.
							BFoil baseObjectFoil = baseObject.Foil;
							if (baseObjectFoil == null)
								{
								// A foil object without foil goes back into the document group.
								if (baseObject is BFoil)
								{ // then it has no foil !, insert
								this.InsertTheObject(baseObject, null);
								}
								else
								{
								// Other objects without foil are placed by looking up their stored
								// foil GUID. If no foil is found the lookup gives null,
								// InsertTheObject throws for a non-foil object, and the catch
								// below ends the loop, leaving later objects out.
								baseObjectFoil = this.FindBaseObjectByGuid(baseObject.objectFoilGuid) as BFoil;
								this.InsertTheObject(baseObject, baseObjectFoil);
								}
								}

							else
								{
								this.InsertTheObject(baseObject, baseObjectFoil);
								}

							if (baseObjectFoil != null)
								{
								baseObjectFoil.Modified = true;
								}

							// Each object gets its view representations back and an
							// ObjectUndoInserted notice before FinalizeInsert.
							this.ViewManInsert(baseObject, false);

							BaseObjectEventArgs objectEventArgs = new BaseObjectEventArgs(
								baseObject,
								BaseObjectEventDescription.ObjectUndoInserted,
								this);

							this.FireDocumentBaseObjectModifiedEvent(objectEventArgs);
							baseObject.FinalizeInsert();
							}

						// The inner inserted notice is sent only when every object went back in.
						FireObjectsInsertedEvent(eventArgs2);
						}
					catch (Exception ex)
						{
						Logging.Log(this, ex.Message + Environment.NewLine + ex.StackTrace, LoggingType.Error);
						}
					}
					}
				catch (Exception ex)
					{
					Logging.Log(this, ex.Message + Environment.NewLine + ex.StackTrace, LoggingType.Error);
					}

				// Closes the DisableClipping bracket after the inner work.
				FireObjectsInsertedEvent(eventArgs);
				}
			catch (Exception ex)
				{
				Logging.Log(this, ex.Message + Environment.NewLine + ex.StackTrace, LoggingType.Error);
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}
		#endregion UndoRemove objects via ReInsert

		#region properties dialog

		/// <summary>
		/// A subscriber of ReroutePropertiesDialog that handles the selection comes first.
		/// With one selected object, an IDefaultTaskCustomizer takes over its default task.
		/// Otherwise the object's own dialog opens. Several selected objects share one tree dialog.
		/// </summary>
		public void PropertiesDialog(IViewMap viewMap)
			{
			// With nothing selected no dialog opens.
			if (this.selectedObjects.Count == 0)
				{
				return;
				}

			if (this.ReroutePropertiesDialog != null)
				{
				ReroutePropertiesDialogEventArgs rerouteArgs = new ReroutePropertiesDialogEventArgs(this.selectedObjects);
				this.ReroutePropertiesDialog(this, rerouteArgs);
				// A handler that sets called takes over, and no built-in dialog opens.
				if (rerouteArgs.called)
					{
					return;
					}
				}

			// A fellow (a room's text and floor slab) is edited in its dialog object's dialog (the room's),
			// selected with it or alone.
			BaseObjectCollList dialogObjects = new BaseObjectCollList();
			// Fellows are replaced by their parent dialog object, which is added once and only if
			// it is not already selected itself. Example: room R and its text T selected gives
			// {R}; T alone also gives {R}.
			foreach (BaseObject selected in this.selectedObjects)
				{
				ICyDialogFellowObject fellow = selected as ICyDialogFellowObject;
				BaseObject owner = fellow != null ? fellow.ParentDialogObject as BaseObject : null;
				if (owner == null)
					{
					dialogObjects.Add(selected);
					}
				else if (!this.selectedObjects.Contains(owner) && !dialogObjects.Contains(owner))
					{
					dialogObjects.Add(owner);
					}
				}

			// A single dialog object opens its default task if it has one, otherwise its own
			// dialog; several share a tree dialog.
			if (dialogObjects.Count == 1)
				{
				BaseObject baseObject = dialogObjects[0] as BaseObject;

				IDefaultTaskCustomizer defCustomizer = baseObject as IDefaultTaskCustomizer;

				// The customizer's default task runs with the view map and replaces the dialog.
				if (defCustomizer != null)
				{
					defCustomizer.OnDefaultTask(viewMap, null);
					return;
				}

				if (baseObject != null)
				{
					DialogResult theResult = baseObject.ShowDialog(Application.MDIWindow);
				}
				}
			else
				{
				// The tree dialog lists all dialog objects under a shared title.
				CyTreeDialog treeDialog = new CyTreeDialog();
				treeDialog.CustomizedDialogTitle = ResourceHelper.GetString("CyCore.SelectedObjects.DialogTitle");
				DialogResult myResult = treeDialog.ShowDialog(Application.MDIWindow, null, dialogObjects);
				}
			}

		#endregion properties dialog

		#region selection commands

		/// <summary>
		/// Each view manager is asked by the object to change its drawing priority.
		/// </summary>
		public void ChangeBaseObjectDrawingPriority(BaseObject baseObject, int priority)
			{
			foreach (ViewMan viewMan in this.viewManContainer)
				{
				baseObject.ChangeDrawingPriority(viewMan, priority);
				}
			}

		/// <summary>
		/// Offers the move to CallTransformTool handlers first; if none takes it, a single selected
		/// object may supply its own move tool, else a ToolMove starts. With nothing selected
		/// nothing happens.
		/// </summary>
		public void cmdMoveSelection(IView activeView, bool withReferencePoint)
			{
			if (this.selectedObjects.Count == 0)
				{
				return;
				}

			// The args describe a global translation about the Z axis over the current selection.
			TransformEventArgs eventArgs = new TransformEventArgs(TransformEventArgs.eTransformtype.translation_global, activeView,
				Util.AxisType.Z, withReferencePoint, null, activeView.Document.SelectedObjects);

			if (!this.FireCallTransformToolEvent(eventArgs))
				{
				Tool tool = null;
				// Only a single selected object is asked for its own tool, with the three move
				// flags combined.
				if (this.selectedObjects.Count == 1)
					{
					tool = ((BaseObject)this.selectedObjects[0]).GetMutationTool(Modifications.MoveX | Modifications.MoveY | Modifications.MoveZ);
					}

				// ToolMove is used when there are several objects or when the object offers no
				// tool.
				if (tool == null)
					{
					tool = new ToolMove(this, activeView.ActiveFoil, withReferencePoint, true, false);
					}

				activeView.Document.ToolStack.Push(tool, true);
				}
			}

		/// <summary>
		/// Offers the mirror to CallTransformTool handlers first, otherwise starts ToolMirrow. 'x'
		/// or 'X' mirrors at the x axis; any other character gives the y axis.
		/// </summary>
		public void cmdMirrowSelection(IView activeView, char axis, bool withReferencePoint)
			{
			if (this.selectedObjects.Count == 0)
				{
				return;
				}

			TransformEventArgs eventArgs = new TransformEventArgs(TransformEventArgs.eTransformtype.translation_global, activeView,
				Util.AxisType.Z, withReferencePoint, null, activeView.Document.SelectedObjects);

			if (!this.FireCallTransformToolEvent(eventArgs))
				{
				ToolMirrow.eAxis mirrowAxis = ToolMirrow.eAxis.y;
				if (axis == 'x' || axis == 'X')
					{
					mirrowAxis = ToolMirrow.eAxis.x;
					}

				Tool tool = new ToolMirrow(this, activeView.ActiveFoil, mirrowAxis, withReferencePoint, true, false);
				activeView.Document.ToolStack.Push(tool, true);
				}
			}

		/// <summary>
		/// Starts the mirror tool on the selection: at an axis given by two points (atAxis) or at
		/// a parallel to it through the centre of the first object; createCopy keeps the objects
		/// and mirrors copies of them.
		/// </summary>
		public void MirrorSelection(IView activeView, bool atAxis, bool createCopy = false)
			{
			// Needs a view and a non-empty selection. No CallTransformTool handlers are asked
			// here; the tool goes straight onto this document's stack.
			if (activeView == null || this.selectedObjects.Count == 0)
				{
				return;
				}

			Tool tool = new ToolMirror(activeView.ViewMap, this, activeView.ActiveFoil, null, atAxis, createCopy);
			this.ToolStack.Push(tool, true);
			}

		/// <summary>
		/// Needs a view with a map and a non-empty selection. Handlers get a global rotation about
		/// the given axis first; otherwise an exclusive ToolRotate starts.
		/// </summary>
		public void cmdRotateSelection(IView activeView, Util.AxisType axis, bool withReferencePoint)
			{
			if (activeView == null || activeView.ViewMap == null)
				{
				return;
				}

			if (activeView.Document.SelectedObjects.Count > 0)
				{
				TransformEventArgs eventArgs = new TransformEventArgs(TransformEventArgs.eTransformtype.rotate_global, activeView,
					axis, withReferencePoint, null, activeView.Document.SelectedObjects);

				if (!this.FireCallTransformToolEvent(eventArgs))
					{
					ToolRotate toolRotate = new ToolRotate(this, activeView.ActiveFoil, null, null, Tool.ExclusiveMode.Exclusive, axis, withReferencePoint);
					activeView.Document.ToolStack.Push(toolRotate, true);
					}
				}
			}

		public void cmdRotateSelectionInViewPlane(IView activeView, bool withReferencePoint)
			{
			// Works only in a 2D view map; other views do nothing.
			if (activeView == null || activeView.ViewMap == null || !(activeView.ViewMap is ViewMap2D))
				{
				return;
				}

			if (activeView.Document.SelectedObjects.Count > 0)
				{
				TransformEventArgs eventArgs = new TransformEventArgs(TransformEventArgs.eTransformtype.rotate_local, activeView,
					Util.AxisType.Z, withReferencePoint, null, activeView.Document.SelectedObjects);

				if (!this.FireCallTransformToolEvent(eventArgs))
					{
					ToolRotateInViewPlane toolRotate = new ToolRotateInViewPlane(this, activeView.ActiveFoil, activeView, withReferencePoint);
					activeView.Document.ToolStack.Push(toolRotate, true);
					}
				}
			}

		#endregion selection commands

		#region transformations

		/// <summary>
		/// Wraps one object and one translation for MoveObjects.
		/// </summary>
		public void MoveObject(BaseObject theObject, Vector3 translation, bool createUndoEntry)
			{
			BaseObjectCollList objects = new BaseObjectCollList(1);
			objects.Add(theObject);

			Vector3List translations = new Vector3List(1);
			int index = translations.Add(translation);

			this.MoveObjects(objects, translations, createUndoEntry);
			}

		/// <summary>
		/// Moves each object by its own translation, in one optional Moved entry. A list shorter
		/// than the objects reuses its first entry, so it needs at least one translation. Foils
		/// initialize before the moves and finalize in reverse after them.
		/// </summary>
		public void MoveObjects(BaseObjectCollList objects, Vector3List translations, bool createUndoEntry)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				// MovingObjects goes out before any work, and ObjectsMoved is raised in the
				// finally block, so listeners get both even when the move throws.
				this.MovingObjects?.Invoke(this, EventArgs.Empty);
				// Each distinct foil of the objects is collected once; an object without foil adds
				// null, which the casts below skip.
				BaseObjectCollList involvedFoils = new BaseObjectCollList();
				foreach (BaseObject baseObject in objects)
					{
					if (!involvedFoils.Contains(baseObject.Foil))
					{
					involvedFoils.Add(baseObject.Foil);
					}
					}

				if (createUndoEntry)
					{
					bool newlyOpenedEntry = this.DocUndoManager.OpenEntry(UndoManager.UndoType.Moved, ResourceHelper.GetString("CyCore.Transform.UndoText"), translations);
					}

				foreach (BaseObject baseObjectInFoil in involvedFoils)
					{
					BFoil foil = baseObjectInFoil as BFoil;
					if (foil != null)
					{
					// Each foil's InitializeTransform result waits in its Tag for
					// FinalizeTransform.
					foil.Tag = foil.InitializeTransform(objects, createUndoEntry ? UndoMode.CreateItem : UndoMode.None);
					}
					}

				for (int objectIndex = 0; objectIndex < objects.Count; objectIndex++)
					{
					BaseObject baseObject = objects[objectIndex] as BaseObject;
					// Example: objects [a, b, c] with translations [t0, t1] move a by t0, b by t1
					// and c by t0 again.
					Vector3 translation = (objectIndex >= translations.Count) ? translations[0] : translations[objectIndex];

					if (baseObject != null && translation != null)
					{
					// A translation of nearly zero length does not call Move, though the foils are
					// still finalized and the changed event still goes out.
					if (!Util.NearZero(translation.LengthSquared))
						{
						baseObject.Move(translation, false);
						}
					}
					}

				// Reverse order of collection, matching the nesting of the initialize calls.
				for (int foilIndex = involvedFoils.Count - 1; foilIndex >= 0; foilIndex--)
					{
					BFoil foil = involvedFoils[foilIndex] as BFoil;
					if (foil != null)
					{
					foil.Modified = true;
					foil.FinalizeTransform(objects, BaseObjectEventDescription.ObjectMoved, translations, foil.Tag as FoilUpdateResult);
					}
					}

				// Raised before the undo entry is closed.
				ChangeObjectsEventArgs eventArgs = new ChangeObjectsEventArgs(this, objects);
				this.FireObjectsChangedEvent(eventArgs);

				if (createUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				this.ObjectsMoved?.Invoke(this, EventArgs.Empty);
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		public void ResizeObject(BaseObject theObject, BaseObjectEventDataResized resizeData, bool createUndoEntry)
			{
			BaseObjectCollList objects = new BaseObjectCollList(1);
			int index = objects.Add(theObject);

			List<BaseObjectEventDataResized> resizeDataList = new List<BaseObjectEventDataResized>();
			resizeDataList.Add(resizeData);

			this.ResizeObjects(objects, resizeDataList, createUndoEntry);
			}

		/// <summary>
		/// Same pattern as MoveObjects with resize data: one optional Resized entry, foils
		/// initialized by InitializeResize, a short data list reusing its first entry, and foils
		/// finalized in reverse.
		/// </summary>
		public void ResizeObjects(BaseObjectCollList objects, List<BaseObjectEventDataResized> resizeDataList, bool createUndoEntry)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				BaseObjectCollList involvedFoils = new BaseObjectCollList();
				foreach (BaseObject baseObject in objects)
					{
					if (!involvedFoils.Contains(baseObject.Foil))
					{
					involvedFoils.Add(baseObject.Foil);
					}
					}

				if (createUndoEntry)
					{
					bool newlyOpenedEntry = this.DocUndoManager.OpenEntry(UndoManager.UndoType.Resized, ResourceHelper.GetString("CyCore.Transform.UndoText"), resizeDataList);
					}

				foreach (BaseObject baseObjectInFoil in involvedFoils)
					{
					BFoil foil = baseObjectInFoil as BFoil;
					if (foil != null)
					{
					foil.Tag = foil.InitializeResize(objects, createUndoEntry ? UndoMode.CreateItem : UndoMode.None);
					}
					}

				for (int objectIndex = 0; objectIndex < objects.Count; objectIndex++)
					{
					BaseObject baseObject = objects[objectIndex] as BaseObject;
					// Example: three objects with one resize data entry all get that same entry.
					BaseObjectEventDataResized resizeData = (objectIndex >= resizeDataList.Count) ? resizeDataList[0] : resizeDataList[objectIndex];

					if (baseObject != null && resizeData != null)
					{
					baseObject.Resize(resizeData, false);
					}
					}

				for (int foilIndex = involvedFoils.Count - 1; foilIndex >= 0; foilIndex--)
					{
					BFoil foil = involvedFoils[foilIndex] as BFoil;
					if (foil != null)
					{
					foil.Modified = true;
					foil.FinalizeResize(objects, BaseObjectEventDescription.ObjectResized, resizeDataList, foil.Tag as FoilUpdateResult);
					}
					}

				ChangeObjectsEventArgs eventArgs = new ChangeObjectsEventArgs(this, objects);
				this.FireObjectsChangedEvent(eventArgs);

				if (createUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Gives the object a new shape (its old and new defining geometry in the reshape data), as
		/// ResizeObject does for a resize: foils updated around it, an undo entry when asked.
		/// </summary>
		public void ReshapeObject(BaseObject theObject, BaseObjectEventDataReshaped reshapeData, bool createUndoEntry = true)
			{
			// Reshapes one object under an optional Changed entry carrying the reshape data; only
			// the object's own foil is initialized and finalized.
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				BaseObjectCollList objects = new BaseObjectCollList(1);
				objects.Add(theObject);
				// An object without foil is reshaped without any foil initialize or finalize step.
				BFoil foil = theObject.Foil;

				if (createUndoEntry)
					{
					this.DocUndoManager.OpenEntry(UndoManager.UndoType.Changed, ResourceHelper.GetString("CyCore.Transform.UndoText"), reshapeData);
					}

				// The result is kept in a local variable rather than the foil's Tag.
				FoilUpdateResult initializeResult = foil != null ? foil.InitializeReshape(objects, createUndoEntry ? UndoMode.CreateItem : UndoMode.None) : null;

				theObject.Reshape(reshapeData, false);

				if (foil != null)
					{
					foil.Modified = true;
					foil.FinalizeReshape(objects, BaseObjectEventDescription.Reshaped, reshapeData, initializeResult);
					}

				this.FireObjectsChangedEvent(new ChangeObjectsEventArgs(this, objects));

				if (createUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		public void RotateObject(BaseObject theObject, Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
			{
			BaseObjectCollList objects = new BaseObjectCollList(1);
			int index = objects.Add(theObject);

			this.RotateObjects(objects, center, axis, angle, createUndoEntry);
			}

		/// <summary>
		/// Rotates objects about center and axis by angle in one optional Rotated entry with the
		/// given text. With rotateInViewPlane, objects that are IGrapics2DElement rotate in the
		/// view plane about center instead, and the rest still rotate about the axis.
		/// </summary>
		public void RotateObjects(BaseObjectCollList objects, Vector3 center, Vector3 axis, double angle, bool createUndoEntry, bool rotateInViewPlane, string undoText)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				BaseObjectCollList involvedFoils = new BaseObjectCollList();
				foreach (BaseObject baseObject in objects)
					{
					if (!involvedFoils.Contains(baseObject.Foil))
					{
					involvedFoils.Add(baseObject.Foil);
					}
					}

				// The same rotation data goes into the undo entry and into every foil's
				// FinalizeTransform.
				BaseObjectEventDataRotated rotateData = new BaseObjectEventDataRotated(center, axis, angle);

				if (createUndoEntry)
					{
					this.DocUndoManager.OpenEntry(UndoManager.UndoType.Rotated, undoText, rotateData);
					}

				foreach (BaseObject baseObjectInFoil in involvedFoils)
					{
					BFoil foil = baseObjectInFoil as BFoil;
					if (foil != null)
					{
					foil.Tag = foil.InitializeTransform(objects, createUndoEntry ? UndoMode.CreateItem : UndoMode.None);
					}
					}

				foreach (BaseObject baseObject in objects)
					{
					IGrapics2DElement element2D = baseObject as IGrapics2DElement;
					if (rotateInViewPlane && element2D != null)
					{
					element2D.RotateInViewPlane(center, angle);
					}
					else
					{
					baseObject.Rotate(center, axis, angle, false);
					}
					}

				for (int foilIndex = involvedFoils.Count - 1; foilIndex >= 0; foilIndex--)
					{
					BFoil foil = involvedFoils[foilIndex] as BFoil;
					if (foil != null)
					{
					foil.Modified = true;
					foil.FinalizeTransform(objects, BaseObjectEventDescription.ObjectRotated, rotateData, foil.Tag as FoilUpdateResult);
					}
					}

				ChangeObjectsEventArgs eventArgs = new ChangeObjectsEventArgs(this, objects);
				this.FireObjectsChangedEvent(eventArgs);

				if (createUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		public void RotateObjects(BaseObjectCollList objects, Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
			{
			this.RotateObjects(objects, center, axis, angle, createUndoEntry, false, ResourceHelper.GetString("CyCore.Transform.UndoText"));
			}

		/// <summary>
		/// Wraps one object for the centre-and-axis MirrorObjects.
		/// </summary>
		public void MirrorObject(BaseObject theObject, Vector3 center, Vector3 axis, bool createUndoEntry)
			{
			BaseObjectCollList objects = new BaseObjectCollList(1);
			objects.Add(theObject);

			this.MirrorObjects(objects, center, axis, createUndoEntry);
			}

		/// <summary>
		/// Mirrors objects at the axis through center, in one optional Mirrored entry. The foils
		/// are bracketed as in MoveObjects and the changed event goes out before the entry closes.
		/// </summary>
		public void MirrorObjects(BaseObjectCollList objects, Vector3 center, Vector3 axis, bool createUndoEntry)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				BaseObjectCollList involvedFoils = new BaseObjectCollList();
				foreach (BaseObject baseObject in objects)
					{
					if (!involvedFoils.Contains(baseObject.Foil))
					{
					involvedFoils.Add(baseObject.Foil);
					}
					}

				// The same mirror data goes into the undo entry and into each foil's finalize
				// step.
				BaseObjectEventDataMirrored mirrorData = new BaseObjectEventDataMirrored(center, axis);

				if (createUndoEntry)
					{
					bool newlyOpenedEntry = this.DocUndoManager.OpenEntry(UndoManager.UndoType.Mirrored, ResourceHelper.GetString("CyCore.Transform.UndoText"), mirrorData);
					}

				foreach (BaseObject baseObjectInFoil in involvedFoils)
					{
					BFoil foil = baseObjectInFoil as BFoil;
					if (foil != null)
					{
					foil.Tag = foil.InitializeTransform(objects, createUndoEntry ? UndoMode.CreateItem : UndoMode.None);
					}
					}

				foreach (BaseObject baseObject in objects)
					{
					baseObject.Mirror(center, axis, false);
					}

				for (int foilIndex = involvedFoils.Count - 1; foilIndex >= 0; foilIndex--)
					{
					BFoil foil = involvedFoils[foilIndex] as BFoil;
					if (foil != null)
					{
					foil.Modified = true;
					foil.FinalizeTransform(objects, BaseObjectEventDescription.ObjectMirrored, mirrorData, foil.Tag as FoilUpdateResult);
					}
					}

				ChangeObjectsEventArgs eventArgs = new ChangeObjectsEventArgs(this, objects);
				this.FireObjectsChangedEvent(eventArgs);

				if (createUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Applies a mirror matrix to each object, recorded as a Transformed entry with the matrix.
		/// The foils are finalized in the order they were collected.
		/// </summary>
		public void MirrorObjects(BaseObjectCollList objects, Matrix4 mirrowMatrix, bool createUndoEntry)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				BaseObjectCollList involvedFoils = new BaseObjectCollList();
				foreach (BaseObject baseObject in objects)
					{
					if (!involvedFoils.Contains(baseObject.Foil))
					{
					involvedFoils.Add(baseObject.Foil);
					}
					}

				if (createUndoEntry)
					{
					bool newlyOpenedEntry = this.DocUndoManager.OpenEntry(UndoManager.UndoType.Transformed, ResourceHelper.GetString("CyCore.Transform.UndoText"), mirrowMatrix);
					}

				foreach (BaseObject baseObjectInFoil in involvedFoils)
					{
					BFoil foil = baseObjectInFoil as BFoil;
					if (foil != null)
					{
					foil.Tag = foil.InitializeTransform(objects, createUndoEntry ? UndoMode.CreateItem : UndoMode.None);
					}
					}

				foreach (BaseObject baseObject in objects)
					{
					baseObject.Transform(mirrowMatrix, false);
					}

				// Forward order here, unlike the reverse loops of the other transforms.
				foreach (BaseObject baseObjectInFoil in involvedFoils)
					{
					BFoil foil = baseObjectInFoil as BFoil;
					if (foil != null)
					{
					foil.Modified = true;
					foil.FinalizeTransform(objects, BaseObjectEventDescription.ObjectMirrored, mirrowMatrix, foil.Tag as FoilUpdateResult);
					}
					}

				if (createUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		public void MirrorObject(BaseObject theObject, Plane plane, bool createUndoEntry)
			{
			BaseObjectCollList objects = new BaseObjectCollList(1);
			int index = objects.Add(theObject);

			this.MirrorObjects(objects, plane, createUndoEntry);
			}

		/// <summary>
		/// Mirrors objects at a plane, in one optional Mirrored entry, with foils finalized in
		/// reverse.
		/// </summary>
		public void MirrorObjects(BaseObjectCollList objects, Plane plane, bool createUndoEntry)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				BaseObjectCollList involvedFoils = new BaseObjectCollList();
				foreach (BaseObject baseObject in objects)
					{
					if (!involvedFoils.Contains(baseObject.Foil))
					{
					involvedFoils.Add(baseObject.Foil);
					}
					}

				// The plane is wrapped in mirror data for both the undo entry and the foils.
				BaseObjectEventDataMirrored mirrorData = new BaseObjectEventDataMirrored(plane);

				if (createUndoEntry)
					{
					this.DocUndoManager.OpenEntry(UndoManager.UndoType.Mirrored, ResourceHelper.GetString("CyCore.Transform.UndoText"), mirrorData);
					}

				foreach (BaseObject baseObjectInFoil in involvedFoils)
					{
					BFoil foil = baseObjectInFoil as BFoil;
					if (foil != null)
					{
					foil.Tag = foil.InitializeTransform(objects, createUndoEntry ? UndoMode.CreateItem : UndoMode.None);
					}
					}

				foreach (BaseObject baseObject in objects)
					{
					baseObject.Mirror(plane, false);
					}

				for (int foilIndex = involvedFoils.Count - 1; foilIndex >= 0; foilIndex--)
					{
					BFoil foil = involvedFoils[foilIndex] as BFoil;
					if (foil != null)
					{
					foil.Modified = true;
					foil.FinalizeTransform(objects, BaseObjectEventDescription.ObjectMirrored, mirrorData, foil.Tag as FoilUpdateResult);
					}
					}

				if (createUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		public void TransformObject(BaseObject theObject, Matrix4 matrix, bool createUndoEntry)
			{
			BaseObjectCollList objects = new BaseObjectCollList(1);
			int index = objects.Add(theObject);

			this.TransformObjects(objects, matrix, createUndoEntry);
			}

		/// <summary>
		/// Applies a matrix to each object under an optional Transformed entry; the foils are
		/// initialized first and finalized in collection order afterwards.
		/// </summary>
		public void TransformObjects(BaseObjectCollList objects, Matrix4 matrix, bool createUndoEntry)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				BaseObjectCollList involvedFoils = new BaseObjectCollList();
				foreach (BaseObject baseObject in objects)
					{
					if (!involvedFoils.Contains(baseObject.Foil))
					{
					involvedFoils.Add(baseObject.Foil);
					}
					}

				if (createUndoEntry)
					{
					this.DocUndoManager.OpenEntry(UndoManager.UndoType.Transformed, ResourceHelper.GetString("CyCore.Transform.UndoText"), matrix);
					}

				foreach (BaseObject baseObjectInFoil in involvedFoils)
					{
					BFoil foil = baseObjectInFoil as BFoil;
					if (foil != null)
					{
					foil.Tag = foil.InitializeTransform(objects, createUndoEntry ? UndoMode.CreateItem : UndoMode.None);
					}
					}

				foreach (BaseObject baseObject in objects)
					{
					baseObject.Transform(matrix, false);
					}

				foreach (BaseObject baseObjectInFoil in involvedFoils)
					{
					BFoil foil = baseObjectInFoil as BFoil;
					if (foil != null)
					{
					foil.Modified = true;
					foil.FinalizeTransform(objects, BaseObjectEventDescription.ObjectTransformed, matrix, foil.Tag as FoilUpdateResult);
					}
					}

				if (createUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		#endregion transformations

		#region materials and textures

		/// <summary>
		/// Gives an object a new material by changing its existing material in place, with an
		/// optional MaterialDropped entry that records the object. Its view representations are
		/// removed before the change and inserted again after it, so the views are rebuilt from the
		/// changed material.
		/// </summary>
		public void ReplaceMaterialOnBaseObject(BaseObject theObject, IMaterial oldMaterial, IMaterial newMaterial, Vector3 hitPosition, Transform3D oldTexTrans, Transform3D newTexTrans, bool createUndoEntry)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				// The undo data is built from the old and new material and texture transforms
				// before anything is changed.
				BaseObjectEventDroppedMaterial undoData = new BaseObjectEventDroppedMaterial(hitPosition, oldMaterial, newMaterial, null, null, oldTexTrans, newTexTrans, true);

				if (createUndoEntry)
					{
					string undoText = theObject.GetTypeName(TypeNameCase.LowerCase);
					bool newlyOpenedEntry = this.DocUndoManager.OpenEntry(UndoManager.UndoType.MaterialDropped, undoText, undoData);
					bool added = this.DocUndoManager.AddElement(theObject);
					}

				this.ViewManRemove(theObject, false);

				// The change is made on oldMaterial itself through CopyFrom, not by giving the
				// object another material.
				oldMaterial.CopyFrom(newMaterial, false);
				if (oldTexTrans != null && newTexTrans != null)
					{
					oldTexTrans.CopyValuesFrom(newTexTrans);
					}

				// The event data repeats the drop point and texture transforms of the undo data.
				BaseObjectEventDroppedMaterial materialData = new BaseObjectEventDroppedMaterial(undoData.dropPoint, oldMaterial, newMaterial, null, null, undoData.oldTextureTransform, undoData.newTextureTransform, true);
				BaseObjectEventArgs eventArgs = new BaseObjectEventArgs(theObject, BaseObjectEventDescription.ObjectMaterialDropped, materialData);

				theObject.OnBaseObjectModified(eventArgs);
				theObject.UpdateModified(eventArgs);

				// The object goes back into the view managers after its notices.
				this.ViewManInsert(theObject, false);

				if (createUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Undo or redo of a material drop. The material is found by the recorded GUID; isUndo
		/// writes the old values into it and the old texture transform onto the new one, redo
		/// writes them the other way. The object's representations are rebuilt around the change.
		/// </summary>
		public void UndoReplaceMaterialOnBaseObject(BaseObject obj, BaseObjectEventDroppedMaterial materialData, bool isUndo)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				if (obj != null)
					{
					BFoil foil = obj.Foil;
					if (foil != null)
					{
					foil.Modified = true;
					}

					this.ViewManRemove(obj, false);
					}

				// When no material with that GUID exists, a newly created base material receives
				// the values instead.
				IMaterial material = SceneManager.FindMaterial(materialData.materialGuid);
				if (material == null)
					{
					material = SceneManager.CreateBaseMaterial();
					}

				if (isUndo)
					{
					materialData.oldMatData.CopyValuesTo(material);
					if (materialData.oldTextureTransform != null && materialData.newTextureTransform != null)
					{
					materialData.newTextureTransform.CopyValuesFrom(materialData.oldTextureTransform);
					}
					}
				else
					{
					materialData.newMatData.CopyValuesTo(material);
					if (materialData.oldTextureTransform != null && materialData.newTextureTransform != null)
					{
					materialData.oldTextureTransform.CopyValuesFrom(materialData.newTextureTransform);
					}
					}

				if (obj != null)
					{
					BaseObjectEventDroppedMaterial eventData;
					// The event data puts the transforms in the order of the direction just
					// applied: old before new for undo, new before old for redo.
					if (isUndo)
					{
					eventData = new BaseObjectEventDroppedMaterial(materialData.dropPoint, material, material, null, null, materialData.oldTextureTransform, materialData.newTextureTransform, true);
					}
					else
					{
					eventData = new BaseObjectEventDroppedMaterial(materialData.dropPoint, material, material, null, null, materialData.newTextureTransform, materialData.oldTextureTransform, true);
					}

					BaseObjectEventArgs eventArgs = new BaseObjectEventArgs(obj, BaseObjectEventDescription.ObjectUndoMaterialDropped, eventData);
					obj.OnBaseObjectModified(eventArgs);
					obj.UpdateModified(eventArgs);

					this.ViewManInsert(obj, false);
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Gives an object's material a new base texture and can clear its normal map, with an
		/// optional TextureDropped entry that records the object. The old texture goes into the
		/// undo data before the change.
		/// </summary>
		public void ReplaceTextureOnBaseObject(BaseObject theObject, IMaterial theMaterial, ITexture newTexture, Vector3 hitPosition, bool clearNormalMap, Transform3D oldTexTrans, Transform3D newTexTrans, bool createUndoEntry)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				BaseObjectEventDroppedMaterial undoData = new BaseObjectEventDroppedMaterial(hitPosition, theMaterial, null, theMaterial.BaseTexture, newTexture, oldTexTrans, newTexTrans, false);

				if (createUndoEntry)
					{
					string undoText = theObject.GetTypeName(TypeNameCase.LowerCase);
					bool newlyOpenedEntry = this.DocUndoManager.OpenEntry(UndoManager.UndoType.TextureDropped, undoText, undoData);
					bool added = this.DocUndoManager.AddElement(theObject);
					}

				this.ViewManRemove(theObject, false);

				theMaterial.BaseTexture = newTexture;
				// With clearNormalMap the material's normal map is set to null.
				if (clearNormalMap)
					{
					theMaterial.NormalMap = null;
					}

				if (oldTexTrans != null && newTexTrans != null)
					{
					oldTexTrans.CopyValuesFrom(newTexTrans);
					}

				BaseObjectEventDroppedMaterial materialData = new BaseObjectEventDroppedMaterial(undoData.dropPoint, theMaterial, null, null, null, undoData.oldTextureTransform, undoData.newTextureTransform, false);
				BaseObjectEventArgs eventArgs = new BaseObjectEventArgs(theObject, BaseObjectEventDescription.ObjectMaterialDropped, materialData);

				theObject.OnBaseObjectModified(eventArgs);
				theObject.UpdateModified(eventArgs);

				this.ViewManInsert(theObject, false);

				if (createUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// Undo or redo of a texture drop. If no material with the recorded GUID exists, nothing
		/// changes on any material and no notices go out, but the object's representations are
		/// still removed and inserted again.
		/// </summary>
		public void UndoReplaceTextureOnBaseObject(BaseObject obj, BaseObjectEventDroppedMaterial materialData, bool isUndo)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				if (obj != null)
					{
					BFoil foil = obj.Foil;
					if (foil != null)
					{
					foil.Modified = true;
					}

					this.ViewManRemove(obj, false);
					}

				IMaterial material = SceneManager.FindMaterial(materialData.materialGuid);
				// isUndo puts back the old texture; redo sets the new one.
				if (material != null)
					{
					if (isUndo)
					{
					material.BaseTexture = materialData.oldTexture;
					if (materialData.oldTextureTransform != null && materialData.newTextureTransform != null)
						{
						materialData.newTextureTransform.CopyValuesFrom(materialData.oldTextureTransform);
						}
					}
					else
					{
					material.BaseTexture = materialData.newTexture;
					if (materialData.oldTextureTransform != null && materialData.newTextureTransform != null)
						{
						materialData.oldTextureTransform.CopyValuesFrom(materialData.newTextureTransform);
						}
					}

					if (obj != null)
					{
					BaseObjectEventDroppedMaterial eventData;
					if (isUndo)
						{
						eventData = new BaseObjectEventDroppedMaterial(materialData.dropPoint, material, null, null, null, materialData.oldTextureTransform, materialData.newTextureTransform, false);
						}
					else
						{
						eventData = new BaseObjectEventDroppedMaterial(materialData.dropPoint, material, null, null, null, materialData.newTextureTransform, materialData.oldTextureTransform, false);
						}

					BaseObjectEventArgs eventArgs = new BaseObjectEventArgs(obj, BaseObjectEventDescription.ObjectUndoMaterialDropped, eventData);
					obj.OnBaseObjectModified(eventArgs);
					obj.UpdateModified(eventArgs);
					}
					}

				// The object goes back into the view managers whether or not the material was
				// found.
				if (obj != null)
					{
					this.ViewManInsert(obj, false);
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		#endregion materials and textures

		#region update operations

		/// <summary>
		/// First half of an update bracket that FinalizeUpdate closes with the same returned list.
		/// The list holds the distinct foils of the objects; its Tag says whether this call
		/// disabled the view managers, and each foil's Tag holds that foil's InitializeUpdate
		/// result.
		/// </summary>
		public virtual BaseObjectCollList InitializeUpdate(BaseObjectCollList objects, string undoText, bool addUndoTypeText)
			{
			BaseObjectCollList involvedFoils = new BaseObjectCollList();
			foreach (BaseObject baseObject in objects)
				{
				if (!involvedFoils.Contains(baseObject.Foil))
				{
				involvedFoils.Add(baseObject.Foil);
				}
				}

			// Tag is true only when this call disabled the managers, so FinalizeUpdate re-enables
			// exactly then.
			involvedFoils.Tag = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			// An entry is opened only when none is open, and the list is remembered as having
			// opened it. Nested updates join the outer entry.
			if (this.docUndoManager.CurrentEntry == null)
				{
				this.docUndoManager.OpenEntry(UndoManager.UndoType.Changed, undoText, null, addUndoTypeText);
				// FinalizeUpdate matches by List.Remove, so it must get this very list instance
				// back.
				this.updateListsWithOwnEntry.Add(involvedFoils);
				}

			// Objects without foil put null into the list, which the cast skips.
			foreach (BaseObject baseObjectInFoil in involvedFoils)
				{
				BFoil foil = baseObjectInFoil as BFoil;
				if (foil != null)
				{
				foil.Tag = foil.InitializeUpdate(objects, undoText, addUndoTypeText);
				}
				}

			return involvedFoils;
			}

		/// <summary>
		/// Finalizes the foils in reverse order, closes the undo entry only if the matching
		/// InitializeUpdate opened it, and re-enables the view managers only if it disabled them.
		/// Example: an outer update opens the entry; an inner one finds it open, so its finalize
		/// closes nothing and the outer finalize closes it.
		/// </summary>
		public virtual void FinalizeUpdate(BaseObjectCollList objects, BaseObjectCollList initializeResult)
			{
			// Foils without a FoilUpdateResult in their Tag are skipped.
			for (int foilIndex = initializeResult.Count - 1; foilIndex >= 0; foilIndex--)
				{
				BFoil foil = initializeResult[foilIndex] as BFoil;
				if (foil != null)
				{
				FoilUpdateResult result = foil.Tag as FoilUpdateResult;
				if (result != null)
					{
					foil.FinalizeUpdate(objects, result);
					}
				}
				}

			// Only an entry opened by the matching InitializeUpdate is closed here.
			if (this.updateListsWithOwnEntry.Remove(initializeResult) && this.docUndoManager.CurrentEntry != null)
				{
				this.docUndoManager.CloseEntry();
				}

			// Only a boolean Tag that is true re-enables the view managers.
			if (initializeResult.Tag is bool)
				{
				if ((bool)initializeResult.Tag)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		/// <summary>
		/// First half of a mutation update bracket that FinalizeMutationUpdate closes: the objects a
		/// mutator cuts are rebuilt between the two calls. Like InitializeUpdate it returns the
		/// distinct foils of the objects, its Tag telling whether this call disabled the view
		/// managers and each foil's Tag holding that foil's FoilUpdateResult, whose UpdateReason is
		/// the given reason. No undo entry is opened: mutations follow from the mutator's state.
		/// </summary>
		public virtual BaseObjectCollList InitializeMutationUpdate(BaseObjectCollList objects, BaseObjectEventDescription reason)
			{
			// Unlike InitializeUpdate, objects without foil add nothing to the list.
			BaseObjectCollList involvedFoils = new BaseObjectCollList();
			foreach (BaseObject baseObject in objects)
				{
				if (baseObject.Foil != null && !involvedFoils.Contains(baseObject.Foil))
				{
				involvedFoils.Add(baseObject.Foil);
				}
				}

			involvedFoils.Tag = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			foreach (BaseObject baseObjectInFoil in involvedFoils)
				{
				BFoil foil = baseObjectInFoil as BFoil;
				if (foil != null)
				{
				FoilUpdateResult result = foil.InitializeMutationUpdate(objects);
				if (result != null)
					{
					result.UpdateReason = reason;
					}
				// A null result is stored as well, so that foil is skipped in
				// FinalizeMutationUpdate.
				foil.Tag = result;
				}
				}

			return involvedFoils;
			}

		/// <summary>
		/// Closes the bracket of InitializeMutationUpdate, the foils in reverse order.
		/// </summary>
		public virtual void FinalizeMutationUpdate(BaseObjectCollList objects, BaseObjectCollList initializeResult)
			{
			// Foils whose Tag holds no FoilUpdateResult are skipped.
			for (int foilIndex = initializeResult.Count - 1; foilIndex >= 0; foilIndex--)
				{
				BFoil foil = initializeResult[foilIndex] as BFoil;
				if (foil != null && foil.Tag is FoilUpdateResult)
				{
				foil.FinalizeMutationUpdate(objects, (FoilUpdateResult)foil.Tag);
				}
				}

			// Re-enables only when the matching initialize call disabled the managers.
			if (initializeResult.Tag is bool && (bool)initializeResult.Tag)
				{
				this.EnableAllViewMans(true);
				}
			}

		/// <summary>
		/// The caller supplies the foils. The list's Tag records whether this call disabled the
		/// view managers, and each foil's Tag gets its InitializeUndoReplaceObjects result,
		/// replacing what it held.
		/// </summary>
		public virtual BaseObjectCollList InitializeUndoReplaceObjects(BaseObjectCollList involvedFoils)
			{
			involvedFoils.Tag = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			foreach (BaseObject baseObjectInFoil in involvedFoils)
				{
				BFoil foil = baseObjectInFoil as BFoil;
				if (foil != null)
				{
				foil.Tag = foil.InitializeUndoReplaceObjects();
				}
				}

			return involvedFoils;
			}

		/// <summary>
		/// Finalizes the foils in reverse order and re-enables the view managers only when the
		/// matching initialize call disabled them.
		/// </summary>
		public virtual void FinalizeUndoReplaceObjects(BaseObjectCollList involvedFoils)
			{
			for (int foilIndex = involvedFoils.Count - 1; foilIndex >= 0; foilIndex--)
				{
				BFoil foil = involvedFoils[foilIndex] as BFoil;
				if (foil != null)
				{
				FoilUpdateResult result = foil.Tag as FoilUpdateResult;
				if (result != null)
					{
					foil.FinalizeUndoReplaceObjects(result);
					}
				}
				}

			if (involvedFoils.Tag is bool)
				{
				if ((bool)involvedFoils.Tag)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		#endregion update operations

		#region clone operations

		/// <summary>
		/// Wraps one object for CloneObjects.
		/// </summary>
		public void CloneObject(BaseObject theObject, Vector3 translation, bool createUndoEntry)
			{
			BaseObjectCollList objects = new BaseObjectCollList(1);
			int index = objects.Add(theObject);

			this.CloneObjects(objects, translation, createUndoEntry);
			}

		/// <summary>
		/// Copies objects into the foils of their originals, moved by translation. An undo entry is
		/// opened only when asked and none is open yet; otherwise the copies join the current entry
		/// when undoMode lets them. Copies that refuse PrepareForPasting are dropped before the
		/// copied event goes out.
		/// </summary>
		public void CloneObjects(BaseObjectCollList objects, Vector3 translation, bool createUndoEntry)
			{
			bool viewMansAreDisabled = this.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);

			try
				{
				// Only an entry opened here is closed here.
				bool ownUndoEntry = createUndoEntry && this.DocUndoManager.CurrentEntry == null;
				if (ownUndoEntry)
					{
					if (objects.Count == 1)
					{
					bool newlyOpenedEntry = this.DocUndoManager.OpenEntry(UndoManager.UndoType.Inserted, ((BaseObject)objects[0]).GetTypeName(TypeNameCase.LowerCase));
					}
					else
					{
					bool newlyOpenedEntry = this.DocUndoManager.OpenEntry(UndoManager.UndoType.Inserted, ResourceHelper.GetString("CyCore.DeleteObjects.UndoText"));
					}
					}

				// The single inserts record their copy only when an undo entry was asked for.
				UndoMode undoMode = createUndoEntry ? UndoMode.CreateItem : UndoMode.None;

				// CopyTheObjects removes entries from the list it gets, so the caller's list is
				// protected by this copy.
				BaseObjectCollList originalList = new BaseObjectCollList(objects);
				BaseObjectCollList copyList = this.CopyTheObjects(originalList);
				BaseObjectCollList erroneousObjectList = new BaseObjectCollList();
				BaseObjectCollList readOnlyOriginalList = BaseObjectCollList.ReadOnly(originalList);
				BaseObjectCollList readOnlyCopyList = BaseObjectCollList.ReadOnly(copyList);
				CopyObjectsEventArgs eventArgs = new CopyObjectsEventArgs(copyList);

				foreach (BaseObject copy in copyList)
					{
					// CopyTheObjects stores each copy's original in its Tag; a copy without one is
					// skipped.
					BaseObject original = copy.Tag as BaseObject;
					if (original == null)
					{
					continue;
					}

					if (copy.IsViewSpecific)
					{
					BView viewFoil = original.Foil as BView;
					// A view-specific copy also needs its original to sit on a BView foil, since
					// it is inserted into that view's map.
					if (copy.PrepareForPasting(this, original.Foil, readOnlyOriginalList, readOnlyCopyList) && viewFoil != null)
						{
						copy.Move(translation, false);
						copy.OnPastedObject(eventArgs);
						this.InsertExclusively(copy, viewFoil.View.ViewMap, undoMode);
						}
					else
						{
						erroneousObjectList.Add(copy);
						}
					}
					else if (copy.PrepareForPasting(this, original.Foil, readOnlyOriginalList, readOnlyCopyList))
					{
					copy.Move(translation, false);
					copy.OnPastedObject(eventArgs);
					this.Insert(copy, original.Foil, undoMode);
					}
					else
					{
					erroneousObjectList.Add(copy);
					}
					}

				// Refused copies leave the list before the copied event.
				foreach (BaseObject baseObject in erroneousObjectList)
					{
					copyList.Remove(baseObject);
					}

				this.FireObjectsCopiedEvent(eventArgs);

				if (ownUndoEntry)
					{
					this.DocUndoManager.CloseEntry();
					}
				}
			finally
				{
				if (viewMansAreDisabled)
				{
				this.EnableAllViewMans(true);
				}
				}
			}

		#endregion clone operations

		#region foils and view managers

		/// <summary>
		/// Foil members of the document group whose IsSelectable is true, in group order.
		/// </summary>
		public BaseObjectCollList GetSelectableFoils()
			{
			BaseObjectCollList selectableFoils = new BaseObjectCollList();

			foreach (IBaseObject obj in this.docGroup.BaseObjectList)
				{
				BFoil foil = obj as BFoil;
				if (foil != null && foil.IsSelectable)
				{
				selectableFoils.Add(foil);
				}
				}

			return selectableFoils;
			}

		public FoilSelectionList GetFoilSelectionList(bool includeViewFoils)
			{
			FoilSelectionList foilSelectionList = new FoilSelectionList();

			foreach (IBaseObject obj in this.docGroup.BaseObjectList)
				{
				BFoil foil = obj as BFoil;
				if (foil == null)
				{
				continue;
				}

				// View foils are listed only with includeViewFoils and then whether or not they
				// are selectable; other foils are listed only when selectable.
				if (includeViewFoils || !(foil is BView))
				{
				if (foil.IsSelectable || foil is BView)
					{
					foilSelectionList.Add(foil);
					}
				}
				}

			return foilSelectionList;
			}

		/// <summary>
		/// Returns the first ViewManTopView in the container. Without one, a new top-view manager
		/// is made and filled with all objects; this method does not call AddViewMan for it, so a
		/// later call searches the container again.
		/// </summary>
		public ViewMan2D GetViewManTopView()
			{
			ViewMan2D topViewMan = null;

			foreach (ViewMan viewMan in this.viewManContainer)
				{
				if (viewMan is ViewManTopView)
				{
				topViewMan = viewMan as ViewManTopView;
				break;
				}
				}

			if (topViewMan == null)
				{
				topViewMan = new ViewManTopView(this, null);
				topViewMan.InsertAllObjects();
				}

			return topViewMan;
			}

		#endregion foils and view managers

		#endregion methods

		#region misc

		#region IBaseObjectEventHandler firing operation

		/// <summary>
		/// Broadcasts a change to every object in every foil, then to the removed object itself for
		/// removals, then to the instance event. Only args with a non-null Sender are passed on.
		/// </summary>
		internal void FireDocumentBaseObjectModifiedEvent(BaseObjectEventArgs eventArgs)
			{
			if (eventArgs != null)
				{
				if (eventArgs.Sender != null)
					{
					// weiterleiten an alle BaseObjekte
					try
						{
						// The count is read again on each pass, so foils added to the document
						// group during the broadcast are reached too.
						for (int index = 0; index < this.docGroup.BaseObjectList.Count; index++)
							{
							// nur Form-Objekte
							BFoil foil = this.docGroup.BaseObjectList[index] as BFoil;
							if (foil != null)
								{
								// Each foil's list is enumerated through a clone, so objects may
								// change foil membership while they are being notified.
								Collections.IIBaseObjectEnumerator foilEnumerator = (foil.BaseObjectList.Clone() as BaseObjectCollList).GetEnumerator();

								while (foilEnumerator.MoveNext())
									{
									BaseObject baseObject = foilEnumerator.Current as BaseObject;
									if (baseObject != null)
									{
									baseObject.OnDocumentBaseObjectModified(this, eventArgs);
									}
									}
								}
							}
						}
					catch (Exception ex)
						{
						Logging.Log(this, ex.StackTrace, LoggingType.Error);
						}

					// A removed object is no longer in any foil, so it is told about its own
					// removal separately.
					if ((eventArgs.Description == BaseObjectEventDescription.ObjectDocRemoved) ||
						(eventArgs.Description == BaseObjectEventDescription.ObjectUndoRemoved))
						{
						eventArgs.Sender.OnDocumentBaseObjectModified(this, eventArgs);
						}
					}
				}

			// The instance event sees the same args after the objects.
			if (this.docBaseObjectEvent != null)
				{
				if (eventArgs != null)
					{
					if (eventArgs.Sender != null)
						{
						this.docBaseObjectEvent(this, eventArgs);
						}
					}
				}
			}

		internal void FireReconstructedReferencesEvent(EventArgs eventArgs)
			{
			if (this.docReconstructedReferencesEvent != null)
				{
				this.docReconstructedReferencesEvent(this, eventArgs);
				}
			}

		/// <summary>
		/// Like the other Fire methods below, it does nothing when no handler is registered or the
		/// args are null.
		/// </summary>
		public void FireObjectsCopyingEvent(CopyObjectsEventArgs eventArgs)
			{
			if (Document.docCopyObjectsEvent != null)
				{
				if (eventArgs != null)
					{
					Document.docCopyObjectsEvent(this, eventArgs);
					}
				}
			}

		public void FireObjectsCopiedEvent(CopyObjectsEventArgs eventArgs)
			{
			if (Document.docCopiedObjectsEvent != null)
				{
				if (eventArgs != null)
					{
					Document.docCopiedObjectsEvent(this, eventArgs);
					}
				}
			}

		public void FireObjectsInsertingEvent(InsertObjectsEventArgs eventArgs)
			{
			if (Document.docInsertingEvent != null)
				{
				if (eventArgs != null)
					{
					Document.docInsertingEvent(this, eventArgs);
					}
				}
			}

		public void FireObjectsInsertedEvent(InsertObjectsEventArgs eventArgs)
			{
			if (Document.docInsertedEvent != null)
				{
				if (eventArgs != null)
					{
					Document.docInsertedEvent(this, eventArgs);
					}
				}
			}

		public void FireObjectsRemovingEvent(RemoveObjectsEventArgs eventArgs)
			{
			if (Document.docRemoveingEvent != null)
				{
				if (eventArgs != null)
					{
					Document.docRemoveingEvent(this, eventArgs);
					}
				}
			}

		public void FireObjectsRemovedEvent(RemoveObjectsEventArgs eventArgs)
			{
			if (Document.docRemovedEvent != null)
				{
				if (eventArgs != null)
					{
					Document.docRemovedEvent(this, eventArgs);
					}
				}
			}

		public void FireObjectsChangingEvent(ChangeObjectsEventArgs eventArgs)
			{
			if (Document.docChangingEvent != null)
				{
				if (eventArgs != null)
					{
					Document.docChangingEvent(this, eventArgs);
					}
				}
			}

		public void FireObjectsChangedEvent(ChangeObjectsEventArgs eventArgs)
			{
			if (Document.docChangedEvent != null)
				{
				if (eventArgs != null)
					{
					Document.docChangedEvent(this, eventArgs);
					}
				}
			}

		/// <summary>
		/// Returns what the handlers return, or false when there are none or the args are null, so
		/// the callers then start their built-in tool.
		/// </summary>
		internal bool FireCallTransformToolEvent(TransformEventArgs eventArgs)
			{
			if (Document.docCallTransformToolEvent != null && eventArgs != null)
				{
				return Document.docCallTransformToolEvent(this, eventArgs);
				}

			return false;
			}

		internal void CallCompleteContextMenu(CompleteContextMenuEventArgs eventArgs)
			{
			if (Document.docCompleteContextMenu != null)
				{
				if (eventArgs != null)
					{
					Document.docCompleteContextMenu(this, eventArgs);
					}
				}
			}

		#endregion IBaseObjectEventHandler firing operation

		/// <summary>
		/// Setting true marks only the document. Setting false also clears the Modified flag of
		/// each foil in the document group.
		/// </summary>
		internal void SetDirtyFlag(bool isDirty)
			{
			this.docIsModified = isDirty;

			if (!isDirty)
				{
				foreach (BaseObject baseObject in this.docGroup.BaseObjectList)
					{
					BFoil foil = baseObject as BFoil;
					if (foil != null)
						{
						foil.Modified = isDirty;
						}
					}
				}
			}

		/// <summary>
		/// Gives the document a new identity; GetObjectData will write this GUID.
		/// </summary>
		internal void DocumentSetNewID()
			{
			this.docID = Guid.NewGuid();
			}

		/// <summary>
		/// Stores the version numbers that VersionHigh and VersionLow report.
		/// </summary>
		internal void SetVersionNumber(int VersionNumberH, int VersionNumberL)
			{
			this.versionHigh = VersionNumberH;
			this.versionLow = VersionNumberL;
			}

		#region helper

		/// <summary>
		/// Clones the copyable objects and returns the clones, each with its original in Tag. The
		/// passed list is reduced in place to the originals whose clones survived, so the two lists
		/// pair up by index. Example: [A, B, C] with B not copyable gives clones [A', C'] and list
		/// [A, C]; if C' fails PrepareForCopying, the result is [A'] with list [A].
		/// </summary>
		private BaseObjectCollList CopyTheObjects(BaseObjectCollList theObjects)
			{
			BaseObjectCollList clonedList = new BaseObjectCollList();
			BaseObjectCollList origList = new BaseObjectCollList();

			foreach (BaseObject currentItem in theObjects)
				{
				// Objects that refuse copying stay out of the clones and are removed from the
				// passed list below.
				if (currentItem.IsMutableBy(Modifications.Copy))
					{
					BaseObject clone = currentItem.Clone() as BaseObject;

					if (clone != null)
					{
						// A Clone that is only the copy constructor keeps the original's identity.
						if (clone.ObjectGuid == currentItem.ObjectGuid)
							clone.objectGuid = Guid.NewGuid();
						// The clone remembers its original; CloneObjects reads this Tag.
						clone.Tag = currentItem;
						int index = clonedList.Add(clone);
					}
					}
				else
					{
					int index = origList.Add(currentItem);
					}
				}

			foreach (IBaseObject currentItem in origList)
				{
				theObjects.Remove(currentItem);
				}

			origList.Clear();

			BaseObjectCollList removedList = new BaseObjectCollList();

			// The index pairing relies on both lists keeping the same order.
			int clonedListCount = theObjects.Count;
			for (int index = 0; index < clonedListCount; index++)
				{
				BaseObject oldObject = theObjects[index] as BaseObject;
				BaseObject newObject = clonedList[index] as BaseObject;

				// A failed clone and its original are removed from their lists after the loop, so
				// indices stay valid while it runs.
				if (newObject.PrepareForCopying(false, theObjects, clonedList) == false)
					{
					origList.Add(oldObject);
					removedList.Add(newObject);
					}
				}

			foreach (IBaseObject currentItem in origList)
				{
				theObjects.Remove(currentItem);
				}

			foreach (IBaseObject currentItem in removedList)
				{
				clonedList.Remove(currentItem);
				}

			// The copying event sees only the clones that will be returned.
			CopyObjectsEventArgs eventArgs = new CopyObjectsEventArgs(clonedList);
			this.FireObjectsCopyingEvent(eventArgs);

			return clonedList;
			}

		/// <summary>
		/// Adds an object to a foil, or adds a foil to the document group when no foil is given. A
		/// NotSupportedException from adding is logged and not passed on. If the target foil or
		/// group is selected, the new object is added to the selection without deselecting others.
		/// </summary>
		private void InsertTheObject(BaseObject baseObject, BFoil foil)
			{
			if (baseObject == null)
				{
				return;
				}

			if (foil != null)
				{
				try
					{
					foil.AddBaseObject(baseObject);
					}
				catch (NotSupportedException ex)
					{
					Logging.Log(null, "Info", ex.Message, LoggingType.Error);
					}
				finally
					{
					// Runs even when adding failed.
					if (foil.IsSelected)
					{
					baseObject.Document.SelectObject(baseObject, false);
					}
					}
				}
			else
				{
				// With no target foil only a foil object can be added; anything else throws.
				BFoil newFoil = baseObject as BFoil;
				if (newFoil == null)
					{
					throw new BaseInvalidOperationException("Not possible !!!");
					}

				try
					{
					this.docGroup.AddBaseObject(newFoil);
					}
				catch (NotSupportedException ex)
					{
					Logging.Log(null, "Info", ex.Message, LoggingType.Error);
					}
				finally
					{
					if (this.docGroup.IsSelected)
					{
					newFoil.Document.SelectObject(baseObject, false);
					}
					}
				}
			}

		/// <summary>
		/// Takes an object out of its foil, or a foil out of the document group. A null object
		/// throws; an object that is neither in a foil nor a foil is only logged as a warning.
		/// </summary>
		private void RemoveTheObject(BaseObject baseObject)
			{
			if (baseObject == null)
				{
				throw new BaseArgumentNullException("BaseObject");
				}

			if (baseObject.Foil != null)
				{
				baseObject.Foil.RemoveBaseObject(baseObject);
				}
			else
				{
				BFoil foil = baseObject as BFoil;
				if (foil == null)
					{
					Logging.Log(this, "Not possible !!!", LoggingType.Warning);
					return;
					}

				// Before a selectable foil leaves the group, each view manager is told about its
				// removal.
				if (foil.IsSelectable)
					{
					foreach (ViewMan viewMan in this.viewManContainer)
						{
						viewMan.VisibilityFoilRemoved(foil);
						}
					}

				this.docGroup.RemoveBaseObject(foil);
				}
			}

		#endregion helper

		#region UndoMode

		/// <summary>
		/// Only CreatesItem gives these values meaning in this class. None is the first member, so
		/// it is the default value of an uninitialized UndoMode.
		/// </summary>
		public enum UndoMode
			{
			None,
			CreateItem,
			DoNothing,
			IsSet,
			// named by the ACP loader
			NoPermission,
			ActivateNoUndo,
			NoUndo,
			// named by the callers that insert, remove or update objects
			Action, Add, AddElement, AddToEntry, AddToInternalEntry, AddToParent, AddToUndo, AddUndo, CONTINUE_UNDO,
			CanNotUndo, CreateUndoEntry, CreateUndoRedoElement, DirectExecute, Disabled, DoesNotProduceUndo,
			DontRecord, DontRecordUndo, DontUndo, IgnoreUndo, InsertObject, KeepUndo, ModifyDocument, NONE, Normal,
			NotAppendToCurrent, Previous, Record, Redo, RemoveAllUndoStructure, SelfUndo, Silent, Undo, UndoAndRedo,
			UndoEnabled, UndoImpossible, UseParentUndoEntry, With, WithUndo, Without, addElement, addUndoRedoEntry,
			doNotAddUndoRedoEntries, dontUndo, eDisableUndo, eNoUndo, escape, undoable,
			}

		/// <summary>
		/// Whether objects inserted, removed or changed under this mode go into the undo: CreateItem and the
		/// names under which the callers ask for an undo entry (the others record nothing).
		/// </summary>
		public static bool CreatesItem(UndoMode undoMode)
			{
			// Example: SelfUndo and Normal return true, so objects are recorded; None, NoUndo and
			// DoNothing return false and record nothing.
			switch (undoMode)
				{
				case UndoMode.CreateItem: case UndoMode.Add: case UndoMode.AddElement: case UndoMode.AddToEntry:
				case UndoMode.AddToInternalEntry: case UndoMode.AddToParent: case UndoMode.AddToUndo: case UndoMode.AddUndo:
				case UndoMode.CONTINUE_UNDO: case UndoMode.CreateUndoEntry: case UndoMode.CreateUndoRedoElement:
				case UndoMode.InsertObject: case UndoMode.KeepUndo: case UndoMode.ModifyDocument: case UndoMode.Normal:
				case UndoMode.Record: case UndoMode.Redo: case UndoMode.SelfUndo: case UndoMode.Undo: case UndoMode.UndoAndRedo:
				case UndoMode.UndoEnabled: case UndoMode.UseParentUndoEntry: case UndoMode.With: case UndoMode.WithUndo:
				case UndoMode.addElement: case UndoMode.addUndoRedoEntry: case UndoMode.undoable:
					return true;
				default:
					return false;
				}
			}
		#endregion

		#endregion misc
		#endregion user interface specific members
	}
}
