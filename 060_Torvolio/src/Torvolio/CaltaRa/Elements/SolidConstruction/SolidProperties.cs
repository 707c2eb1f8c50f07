/*
 * Holds the dialog data for solid elements: a CSG tree built from a primitive type, plus a 3D
 * preview and a selected tree node. Each copy path gives the target its own tree. The copy
 * constructor builds a new CsgTree from the source's tree. CopyValuesTo copies into the
 * destination's tree when IsCopyableTo allows it and otherwise replaces that tree. Serialization
 * stores the tree under the key "solidTree". AddDialogPages raises the base class's adding and
 * added events in that order and adds no pages itself, while subclasses supply the preview object.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CySolid.Csg;
using Torvolio.PrilaZo;
using Torvolio.Preview;

namespace Torvolio.CaltaRa.Elements.SolidConstruction
{
	[Serializable]
	public abstract class SolidProperties : AECProperties, ICyDialogPageProvider, ICyDialogPreviewProvider
	{
		protected CsgTree solidTree;
		/// <summary>
		/// Runtime-only: neither the copy constructor, CopyValuesTo nor GetObjectData carries the
		/// preview or the selected node over.
		/// </summary>
		protected TorvolioPreview preview3D;
		protected CsgTreeNode selectedNode;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="primitveType">System.Type</param>
		/// <param name="CsgPrimitive">primitive type of the solid tree</param>
		protected SolidProperties(Type primitveType, PrimitiveType CsgPrimitive) 
			: base(primitveType, (int)CsgPrimitive)
		{
			// The same primitive type goes to the base class as an int and to the new tree.
			this.solidTree = new CsgTree(CsgPrimitive);
		}

		protected SolidProperties(SolidProperties source) : base(source)
		{
			// The base constructor has already run with this argument before this check is
			// reached.
			if (source == null)
				throw new BaseArgumentNullException("source");
			this.solidTree = new CsgTree(source.solidTree);
		}

		#region CyGUI.ICyDialogData Members
		/// <summary>
		/// Serialization-constructor
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected SolidProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// The key must match the one written in GetObjectData.
			this.solidTree = (CsgTree)info.GetValue("solidTree", typeof(CsgTree));
		}

		#endregion

		#region CyGUI.CyDialogData Overrides
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			// Copying onto itself returns early, so the tree is never copied onto itself.
			if(destination == this) return;

			// The type is checked before base.CopyValuesTo runs, so a wrong destination throws
			// before any base values are copied.
			SolidProperties dialogData = destination as SolidProperties;
			if (dialogData == null)
				throw new BaseArgumentException("Parameter has not type 'SolidProperties'.", "destination");

			// Call base implementation
			base.CopyValuesTo(destination);

			// Copy value which is reference type
			if (this.solidTree.IsCopyableTo(dialogData.solidTree))
				this.solidTree.CopyValuesTo(dialogData.solidTree);
			else
				dialogData.solidTree = new CsgTree(this.solidTree);
		}

		#endregion

		#region ICyDialogPageProvider Members

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// One args object passes through both events, so handlers of the added event see
			// whatever the adding handlers did; the method always returns true.
			AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
			base.FireAddingDialogPages(e);
			base.FireAddedDialogPages(e);
			return true;
		}

		#endregion

		#region ICyDialogPreviewProvider Members

		public TorvolioPreview Preview3D
		{
			get
			{
				return this.preview3D;
			}
			set
			{
				this.preview3D = value;
			}
		}

		public abstract object PreviewObject
		{
			get;
		}

		public abstract void CreatePreviewObject();

		public abstract void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs);

		#endregion


		#region ISerializable Members

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData (info, context);
			// Only the tree is added here; preview and selected node are not stored.
			info.AddValue("solidTree", this.solidTree);
		}

		#endregion
		
		public CsgTreeNode SelectedNode
		{
			get
			{
				return this.selectedNode;
			}
			set
			{
				this.selectedNode = value;
			}
		}

		/// <summary>
		/// Read-only; in the shown code only the constructors and CopyValuesTo assign the field.
		/// </summary>
		public CsgTree SolidTree
		{
			get
			{
				return this.solidTree;
			}
		}
	}
}
