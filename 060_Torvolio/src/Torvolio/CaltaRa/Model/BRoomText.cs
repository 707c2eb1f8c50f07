/*
 * A label attached to a room that follows its parent room through loading, updates and deletion,
 * and cannot be transformed on its own. After deserialization it either re-registers with its room
 * or, having no parent, waits in a deferred update list. While live, it reacts only to
 * notifications from its parent: it re-links itself as the room's text or removes itself from the
 * document. It also keeps a dialog parent reference, which copies made through Clone and CloneUndo
 * keep.
 */
using System;
using System.Runtime;
using System.Runtime.Serialization;
using System.Text;
using System.Xml.Serialization;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyCore.Text;
using Torvolio.CyVisu;
using Torvolio.CySolid;

namespace Torvolio.CaltaRa.Model
{
	[Serializable]
	public class BRoomText : BChildText, ICyDialogFellowObject
	{
		#region Instanced Variables
		/// <summary>
		/// Only the single-argument copy constructor copies this, so a copy made for a new parent
		/// starts with it unset.
		/// </summary>
		private ICyDialogObject parentDialogObject;
		#endregion

		#region Constructor/Destructor
		public BRoomText(Document doc, BaseObject parentObject, IView view, TextProperties properties) : base(doc, parentObject, view, properties, true, typeof(BRoomText), 0)
		{
		}
		public BRoomText(BRoomText source, BaseObject newParentObject) : base(source, newParentObject)
		{
		}
		public BRoomText(BRoomText source) : base(source)
		{
			parentDialogObject = source.parentDialogObject;
		}
		#endregion
		#region (De-)Serialization
		protected BRoomText(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
		#endregion
		#region Miscellaneous handling
		public override bool IsMutableBy(Modifications modification)
		{
			if (!(base.IsMutableBy(modification)))
			{
				return false;
			}
			// Any request that includes a transform flag is refused even when the base would allow
			// it, so only non-transform changes get through.
			if (FlagSet.AnyFlagsSet(modification, Modifications.Transform))
			{
				return false;
			}
			return true;
		}
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			// With no parent after loading, the text is handed to AECManager.DeferredTextUpdates; with a BRoom
			// parent, the room is told about it again through SetTextFellow.
			if (this.Parent == null)
			{
				AECManager.DeferredTextUpdates.Add(this);
			}
			else
			{
				if (this.Parent is BRoom)
				{
					((BRoom) this.Parent).SetTextFellow(this);
				}
			}
		}
		public override object Clone()
		{
			// A fresh objectGuid makes the clone a distinct object, while CloneUndo keeps the
			// original Guid so the snapshot still matches the object it records.
			return new BRoomText(this){objectGuid = Guid.NewGuid()};
		}
		public override object CloneUndo()
		{
			return new BRoomText(this);
		}
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Singular:
				{
					return ResourceHelper.GetString("strRoomTextSingular");
				}

				case TypeNameCase.Plural:
				{
					return ResourceHelper.GetString("strRoomTextPlural");
				}

				case TypeNameCase.Genitive:
				{
					return ResourceHelper.GetString("strRoomTextGenitive");
				}

				// Any other name case falls back to the base type name.
				default:
				{
					return base.GetTypeName(nameCase);
				}

			}
		}
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			// Notifications that arrive while this text is updating itself are ignored.
			if (this.updatingObject)
			{
				return;
			}
			// Only the parent's own notifications are handled here; the base has already seen
			// every notification.
			if ((this.Parent == eventArgs.Sender))
			{
				switch (eventArgs.Description)
				{
					case BaseObjectEventDescription.ObjectUpdated:
					{
						if (this.Parent is BRoom)
						{
							((BRoom) this.Parent).SetTextFellow(this);
						}
						break;
					}

					// Tell the room through RemoveTextFellow before it is deleted, while the room is still
					// reachable through Parent.
					// The core announces the deletion as Deleted; the text leaves the plan with its room (a
					// rebuilt room that reuses the text puts it back).
					case BaseObjectEventDescription.ObjectDeleting:
					case BaseObjectEventDescription.Deleted:
					{
						if (this.Parent is BRoom)
						{
							((BRoom) this.Parent).RemoveTextFellow(this);
						}
						this.Document.Remove(this, Document.UndoMode.Silent);
						break;
					}

				}
			}
		}
		public override void ExChangeReference(BaseObject removingObject, BaseObject insertingObject)
		{
			base.ExChangeReference(removingObject, insertingObject);
			// The dialog parent follows the exchange, so insertingObject must implement
			// ICyDialogObject or the cast throws.
			if ((this.parentDialogObject == removingObject))
			{
				this.parentDialogObject = ((ICyDialogObject) insertingObject);
			}
		}
		#endregion
		#region ICyDialogFellowObject
		public ICyDialogObject ParentDialogObject
		{
			get
			{
				return this.parentDialogObject;
			}
			set
			{
				this.parentDialogObject = value;
			}
		}
		#endregion
	}
}
