using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Base of the nodes of the building model (environment, terrain, building, storey,
	/// apartment, room): a document object that knows the node above it and its level.
	/// </summary>
	[Serializable]
	public abstract class AECModelNode : BaseObject, IAECModelNode
	{
		/// <summary>
		/// Name of the foil that holds the model nodes of a document.
		/// </summary>
		public const string InternalAECFoilName = "InternalAECFoil";

		/// <summary>
		/// The node above this one; null for the root (the environment).
		/// </summary>
		protected IAECModelNode parent;

		/// <summary>
		/// The parent's guid as read from a file; OnReconstructReferences turns it into the node.
		/// </summary>
		[NonSerialized]
		private Guid parentGuid;

		protected AECModelNode(Document doc, IAECModelNode parentNode)
			: base(doc)
		{
			this.parent = parentNode;
		}

		protected AECModelNode(AECModelNode source)
			: base(source)
		{
			this.parent = source.parent;
		}

		protected AECModelNode(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.parentGuid = (Guid)info.GetValue("ParentGuid", typeof(Guid));
		}

		public IAECModelNode Parent
		{
			get { return this.parent; }
			internal set { this.parent = value; }
		}

		public bool IsRoot
		{
			get { return this.parent == null; }
		}

		/// <summary>
		/// Height of the node's base above the zero level of the model.
		/// </summary>
		public abstract double Level { get; }

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			if (this.parent == null && this.parentGuid != Guid.Empty && this.Document != null)
			{
				this.parent = this.Document.FindBaseObjectByGuid(this.parentGuid) as IAECModelNode;
			}
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			BaseObject parentObject = this.parent as BaseObject;
			info.AddValue("ParentGuid", parentObject != null ? parentObject.ObjectGuid : Guid.Empty);
		}
	}
}
