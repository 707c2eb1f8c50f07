using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// A text that belongs to another object (its parent: a room, an opening, a measure...). It
	/// references the parent, and when the parent changes it takes its text, position, angle and
	/// alignment from it again (when the parent is an <see cref="IChildTextProvider"/>; the
	/// parent may give several texts, told apart by <see cref="ChildTextIndex"/>).
	/// </summary>
	[Serializable]
	public class BChildText : BText
	{
		[NonSerialized]
		private BaseObject parent;
		private int childTextIndex;
		private ChildTextProperties childTextProps;

		public BChildText(Document doc, BaseObject parentObject, IView view, TextProperties properties,
			bool autoText, Type baseObjectType)
			: this(doc, parentObject, view, properties, autoText, baseObjectType, 0, 0)
		{
		}

		public BChildText(Document doc, BaseObject parentObject, IView view, TextProperties properties,
			bool autoText, Type baseObjectType, int subType)
			: this(doc, parentObject, view, properties, autoText, baseObjectType, subType, 0)
		{
		}

		/// <param name="doc">The document.</param>
		/// <param name="parentObject">The object the text belongs to.</param>
		/// <param name="view">The view the text is measured for; null for the main window.</param>
		/// <param name="properties">The text and its font (copied); null for the registered
		/// defaults of the base object type.</param>
		/// <param name="autoText">Whether the text is taken from the parent.</param>
		/// <param name="baseObjectType">The kind of text (whose defaults are used without properties).</param>
		/// <param name="subType">The sub kind of text.</param>
		/// <param name="childIndex">Which of the parent's texts this is.</param>
		public BChildText(Document doc, BaseObject parentObject, IView view, TextProperties properties,
			bool autoText, Type baseObjectType, int subType, int childIndex)
			: base(doc, view, false, GetStartPosition(parentObject, childIndex),
				properties ?? FindDefaultProperties(baseObjectType, subType))
		{
			this.childTextIndex = childIndex;
			this.childTextProps = new ChildTextProperties(autoText, true);
			this.Parent = parentObject;
			this.RebuildText();
		}

		public BChildText(BChildText source)
			: base(source)
		{
			this.childTextIndex = source.childTextIndex;
			this.childTextProps = new ChildTextProperties(source.childTextProps);
			this.Parent = source.parent;
		}

		/// <summary>
		/// A copy that belongs to another parent (e.g. the copy of the parent).
		/// </summary>
		public BChildText(BChildText source, BaseObject newParentObject)
			: base(source)
		{
			this.childTextIndex = source.childTextIndex;
			this.childTextProps = new ChildTextProperties(source.childTextProps);
			if (source.parent != null)
			{
				this.RemoveReferenceTo(source.parent);
			}
			this.Parent = newParentObject;
		}

		protected BChildText(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.childTextIndex = info.GetInt32("ChildTextIndex");
			this.childTextProps = new ChildTextProperties(info.GetBoolean("AutoText"), info.GetBoolean("AutoPlace"));
		}

		private static Vector3 GetStartPosition(BaseObject parentObject, int childIndex)
		{
			IChildTextProvider provider = parentObject as IChildTextProvider;
			Vector3 position = provider != null ? provider.GetAutoPosition(childIndex) : null;
			return position != null ? new Vector3(position) : new Vector3();
		}

		private static TextProperties FindDefaultProperties(Type baseObjectType, int subType)
		{
			TextProperties defaults = Application.BaseProps != null ?
				Application.BaseProps.FindBaseProperties(baseObjectType, subType) as TextProperties : null;
			return defaults ?? new TextProperties(baseObjectType, subType);
		}

		#region properties

		/// <summary>
		/// The object the text belongs to; the text references it.
		/// </summary>
		public BaseObject Parent
		{
			get { return this.parent; }
			set
			{
				if (this.parent == value)
				{
					return;
				}
				if (this.parent != null)
				{
					this.RemoveReferenceTo(this.parent);
				}
				this.parent = value;
				if (value != null)
				{
					this.AddReferenceTo(value);
				}
			}
		}

		/// <summary>
		/// Which of the parent's texts this is.
		/// </summary>
		public int ChildTextIndex
		{
			get { return this.childTextIndex; }
			set { this.childTextIndex = value; }
		}

		/// <summary>
		/// What the text takes from its parent (the text, the place).
		/// </summary>
		public ChildTextProperties ChildTextProps
		{
			get { return this.childTextProps; }
		}

		/// <summary>
		/// Whether the text is taken from the parent.
		/// </summary>
		public bool AutoText
		{
			get { return this.childTextProps.AutoText; }
			set { this.childTextProps.AutoText = value; }
		}

		#endregion

		#region parent

		/// <summary>
		/// Takes the text (when it is automatic) and, when it is placed automatically, the
		/// position, the angle and the alignment from the parent again.
		/// </summary>
		public virtual void RebuildText()
		{
			IChildTextProvider provider = this.parent as IChildTextProvider;
			TextProperties props = this.TextProps;
			if (provider == null || props == null)
			{
				return;
			}

			if (this.childTextProps.AutoText)
			{
				props.Text = provider.GetAutoText(this.childTextIndex) ?? string.Empty;
			}
			if (!this.childTextProps.AutoPlace)
			{
				return;
			}
			props.Angle = provider.GetAutoAngle(this.childTextIndex);
			props.TextData.HAlign = provider.GetAutoHAlign(this.childTextIndex);
			props.TextData.VAlign = provider.GetAutoVAlign(this.childTextIndex);
			Vector3 position = provider.GetAutoPosition(this.childTextIndex);
			if (position != null)
			{
				this.transformation.MoveTo(position);
			}
		}

		/// <summary>
		/// When the parent changed, the text follows it.
		/// </summary>
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			if (this.updatingObject || eventArgs == null || eventArgs.Sender != this.parent)
			{
				return;
			}

			switch (eventArgs.Description)
			{
				// a parent that goes away is not asked for its text again; a room's or a height point's text goes
				// with it (BRoomText, BHeightPointText)
				case BaseObjectEventDescription.Removed:
				case BaseObjectEventDescription.Deleted:
				case BaseObjectEventDescription.ObjectDeleted:
				case BaseObjectEventDescription.ObjectDocRemoved:
				case BaseObjectEventDescription.ObjectUndoRemoved:
					break;
				// a parent that Undo or Redo replaces by its copy hands the text on to the copy
				case BaseObjectEventDescription.ReferenceExchanged:
					if (eventArgs.Data is BaseObject inserting)
					{
						this.ExChangeReference(this.parent, inserting);
					}
					goto default;
				default:
					this.updatingObject = true;
					try
					{
						this.RebuildText();
					}
					finally
					{
						this.updatingObject = false;
					}
					break;
			}
		}

		/// <summary>
		/// After loading, the parent is the object the text references.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			this.parent = null;
			foreach (IBaseObject referenced in this.ReferencedObjects)
			{
				BaseObject baseObject = referenced as BaseObject;
				if (baseObject != null)
				{
					this.parent = baseObject;
					break;
				}
			}
		}

		public override void ExChangeReference(BaseObject removingObject, BaseObject insertingObject)
		{
			base.ExChangeReference(removingObject, insertingObject);
			if (this.parent == removingObject)
			{
				this.parent = insertingObject;
			}
		}

		#endregion

		#region cloning / serialization

		/// <summary>
		/// The copy of a text copied with its parent belongs to the parent's copy (origs[i] is the original of
		/// copies[i]).
		/// </summary>
		public override bool PrepareForCopying(bool notifyDereferencedObjects, BaseObjectCollList origs, BaseObjectCollList copies)
		{
			this.TakeCopiedParent(origs, copies);
			return base.PrepareForCopying(notifyDereferencedObjects, origs, copies);
		}

		public override bool PrepareForPasting(Document document, BFoil foil, BaseObjectCollList copyObjects, BaseObjectCollList pasteObjects)
		{
			this.TakeCopiedParent(copyObjects, pasteObjects);
			return base.PrepareForPasting(document, foil, copyObjects, pasteObjects);
		}

		private void TakeCopiedParent(BaseObjectCollList origs, BaseObjectCollList copies)
		{
			int index = copies.IndexOf(this);
			BChildText source = index >= 0 ? origs[index] as BChildText : null;
			int parentIndex = source != null && source.parent != null ? origs.IndexOf(source.parent) : -1;
			if (parentIndex >= 0)
			{
				this.Parent = copies[parentIndex] as BaseObject;
			}
		}

		public override object Clone()
		{
			BChildText obj = new BChildText(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BChildText(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("ChildTextIndex", this.childTextIndex);
			info.AddValue("AutoText", this.childTextProps.AutoText);
			info.AddValue("AutoPlace", this.childTextProps.AutoPlace);
		}

		#endregion
	}
}
