using Torvolio.CyCore;
using Torvolio.CyMath.Geo2D;
using Torvolio.CySolid.Collections;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Provides delegate objects for AEC elements to work with other elements.
	/// </summary>
	public class TreeMutationDelegates
	{

		/// <summary>Parent element.</summary>
		private AECElement parent;
		
		/// <summary>Delegate for adding undo entries.</summary>
		public DelegateAddUndoEntry delegateAddUndoEntry;
		
		/// <summary>Delegate for removing a tree from the document.</summary>
		private DelegateRemoveTreeFromDocument delegateRemoveTreeFromDocument;
		
		/// <summary>Delegate for inserting a tree into the document.</summary>
		private DelegateInsertTreeToDocument delegateInsertTreeToDocument;
		
		/// <summary>Delegate for updating a tree.</summary>
		public DelegateUpdateTree delegateUpdateTree;
		
		/// <summary>Delegate for rebuilding a tree.</summary>
		private DelegateRebuildTree delegateRebuildTree;

		/// <summary>Delegate called when a tree was transformed.</summary>
		public DelegateTransformedTree delegateTransformedTree;

		/// <summary>Delegate for getting the update data.</summary>
		public DelegateGetUpdateData delegateGetUpdateData;
		
		/// <summary>Delegate for getting the element to rebuild.</summary>
		private DelegateGetRebuildElement delegateGetRebuildElement;

		/// <summary>
		/// Initializes a new instance of the <see cref="TreeMutationDelegates"/> class.
		/// </summary>
		/// <param name="parent">This elements parent</param>
		public TreeMutationDelegates(AECElement parent)
		{
			// The parent is passed as the first argument to RebuildTree and GetRebuildElement.
			this.parent = parent;
		}

		/// <summary>
		/// Delegate method for adding undoable entries.
		/// </summary>
		/// <param name="undoMode">The undo mode.</param>
		/// <param name="undoType">Type of the undo.</param>
		public void AddUndoEntry(Document.UndoMode undoMode, CyCore.UndoRedo.UndoManager.UndoType undoType)
		{
			// Each invoker does nothing when its delegate is unset, so calls are safe before the
			// Set properties are used.
			if (delegateAddUndoEntry != null)
				delegateAddUndoEntry(undoMode, undoType);
		}

		/// <summary>
		/// Delegate method for removing a solid collection tree from the document.
		/// </summary>
		/// <param name="args">Arguments about the undo and activity mode.</param>
		public void RemoveTreeFromDocument(TreeArgs args)
		{
			if (delegateRemoveTreeFromDocument != null)
				delegateRemoveTreeFromDocument(args);
		}

		/// <summary>
		/// Delegate method for inserting a solid collection tree into the document.
		/// </summary>
		/// <param name="insertFoil">The Start Foil</param>
		/// <param name="args">Arguments about the undo and activity mode.</param>
		public void InsertTreeToDocument(TreeArgs args, BFoil insertFoil)
		{
			if (delegateInsertTreeToDocument != null)
				delegateInsertTreeToDocument(args, insertFoil);
		}

		/// <summary>
		/// Delegate method to update a SolidCollection.
		/// </summary>
		/// <param name="undoMode">The undo mode.</param>
		/// <param name="updateData">The update data.</param>
		/// <param name="reactive">If set to <c>true</c> [reactive].</param>
		/// <param name="replace">if set to <c>true</c> [replace].</param>
		/// <param name="sendEvents">if set to <c>true</c> [send events].</param>
		public void UpdateTree(
			Document.UndoMode undoMode, 
			object updateData, 
			bool reactive, 
			bool replace, 
			bool sendEvents)
		{
			if (delegateUpdateTree != null)
				delegateUpdateTree(
					undoMode, 
					updateData, 
					reactive, 
					replace, 
					sendEvents);
		}

		/// <summary>
		/// Delegate method for rebuilding loctree.
		/// </summary>
		/// <param name="data">New data for the element to rebuild its tree.</param>
		public void RebuildTree(object data)
		{
			// Only set when the source element is a tree element, so for non-tree elements this
			// call does nothing.
			if (delegateRebuildTree != null)
				delegateRebuildTree(parent, data);
		}

		/// <summary>
		/// Delegate method called after a tree was transformed.
		/// </summary>
		public void TransformedTree()
		{
			if (delegateTransformedTree != null)
				delegateTransformedTree();
		}

		/// <summary>
		/// Delegate method to get element's update data.
		/// </summary>
		/// <param name="reason">Mutation reason.</param>
		/// <returns>Element's update data.</returns>
		public object GetUpdateData(TreeMutationReason reason)
		{
			if (delegateGetUpdateData != null)
				return delegateGetUpdateData(reason);
			// Null also means no delegate is attached; callers cannot tell that apart from a
			// delegate that returned null.
			return null;
		}

		/// <summary>
		/// Delegate method to retrieve the element whose data is required to rebuild a tree.
		/// </summary>
		/// <param name="reason">Mutation reason.</param>
		/// <returns>The parent object whose data are required for rebuilding the tree..</returns>
		public object GetRebuildElement(TreeMutationReason reason)
		{
			if (delegateGetRebuildElement != null)
				return this.delegateGetRebuildElement(parent, reason);
			return null;
		}

		/// <summary>
		/// Write-Only property to set the update delegates.
		/// </summary>
		/// <value>The new set update delegates.</value>
		/// <remarks>Set a <c>null</c> object to terminate the delegates.</remarks>
		public AECElement SetUpdateDelegates
		{
			set
			{
				// These Set properties only bind methods of the given element, and passing null
				// detaches them. Rebinding replaces the delegate rather than combining it.
				if (value != null)
				{
					// Delegate to update a tree.
					delegateUpdateTree =
						new DelegateUpdateTree(value.UpdateTree);
				}
				else
					delegateUpdateTree = null;
			}
		}

		/// <summary>
		/// Write-Only property to set the rebuild delegates.
		/// </summary>
		/// <value>The new set rebuild delegates.</value>
		/// <remarks>Set a <c>null</c> object to terminate the delegates.</remarks>
		public AECElement SetRebuildDelegates
		{
			set
			{
				if (value != null)
				{
					delegateGetRebuildElement =
						new DelegateGetRebuildElement(value.GetRebuildElement);
					delegateRemoveTreeFromDocument =
						new DelegateRemoveTreeFromDocument(value.RemoveTreeFromDocument);
					delegateInsertTreeToDocument =
						new DelegateInsertTreeToDocument(value.InsertTreeToDocument);
					// IsTreeElement is trusted to mean the element implements IAECTreeElement.
					// Otherwise the 'as' cast yields null and the method-group conversion throws.
					if (value.IsTreeElement)
						delegateRebuildTree =
							(value as IAECTreeElement).RebuildTree;
					else
						delegateRebuildTree = null;
				}
				else
				{
					// All four rebuild-related delegates are cleared together so that a partial
					// binding never remains.
					delegateGetRebuildElement = null;
					delegateRemoveTreeFromDocument = null;
					delegateInsertTreeToDocument = null;
					delegateRebuildTree = null;
				}
			}
		}

		/// <summary>
		/// Write-Only property to set the undo entry delegate.
		/// </summary>
		/// <value>The new set undo entry delegate.</value>
		/// <remarks>Set a <c>null</c> object to terminate the the delegate.</remarks>
		public AECElement SetUndoEntryDelegate
		{
			set
			{
				if (value != null)
				{
					delegateAddUndoEntry =
						new DelegateAddUndoEntry(value.AddUndoEntry);
				}
				else
					this.delegateAddUndoEntry = null;
			}
		}

		/// <summary>
		/// Write-Only property to set the 'get update data' delegate.
		/// </summary>
		/// <value>The new set 'get update data' delegate.</value>
		/// <remarks>Set a <c>null</c> object to terminate the the delegate.</remarks>
		public AECElement SetGetUpdateDataDelegate
		{
			set
			{
				if (value != null)
				{
					delegateGetUpdateData =
						new DelegateGetUpdateData(value.GetUpdateData);
				}
				else
					this.delegateGetUpdateData = null;
			}
		}

		/// <summary>
		/// Write-Only property to set the "transformed tree" delegate.
		/// </summary>
		/// <value>The new set "transformed tree" delegate.</value>
		/// <remarks>Set a <c>null</c> object to terminate the the delegate.</remarks>
		public AECElement SetTransformedTreeDelegate
		{
			set
			{
				if (value != null)
				{
					delegateTransformedTree =
						new DelegateTransformedTree(value.TransformedTree);
				}
				else
					delegateTransformedTree = null;
			}
		}
	}
}
