using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A container of base objects. The document's top group holds the foils, a foil holds its
	/// objects; a group made by "group objects" (groupsMembers true) also becomes the
	/// <see cref="BaseObject.Group"/> of its members, so they are selected together.
	/// </summary>
	[Serializable]
	public class BGroup : BaseObject
	{
		protected BaseObjectCollList baseObjectList;
		private readonly bool groupsMembers;

		public BGroup(Document doc)
			: this(doc, false)
		{
		}

		public BGroup(Document doc, bool groupsMembers)
			: base(doc)
		{
			this.groupsMembers = groupsMembers;
			this.baseObjectList = new BaseObjectCollList();
			this.baseObjectList.IsUnique = true;
		}

		public BGroup(BGroup source)
			: base(source)
		{
			this.groupsMembers = source.groupsMembers;
			this.baseObjectList = new BaseObjectCollList();
			this.baseObjectList.IsUnique = true;
		}

		protected BGroup(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.groupsMembers = info.GetBoolean("GroupsMembers");
			this.baseObjectList = (BaseObjectCollList)info.GetValue("BaseObjectList", typeof(BaseObjectCollList));
		}

		/// <summary>
		/// The objects of the group (the foils of the document group, the objects of a foil).
		/// </summary>
		public BaseObjectCollList BaseObjectList
		{
			get { return this.baseObjectList; }
		}

		/// <summary>
		/// True for a group made from objects; its members name it as their group.
		/// </summary>
		public bool GroupsMembers
		{
			get { return this.groupsMembers; }
		}

		public virtual void AddBaseObject(BaseObject baseObject)
		{
			if (baseObject == null)
			{
				throw new BaseArgumentNullException("baseObject");
			}

			this.baseObjectList.Add(baseObject);
			if (this.groupsMembers)
			{
				baseObject.Group = this;
			}
		}

		public virtual void RemoveBaseObject(BaseObject baseObject)
		{
			if (baseObject == null)
			{
				throw new BaseArgumentNullException("baseObject");
			}

			this.baseObjectList.Remove(baseObject);
			if (this.groupsMembers && baseObject.Group == this)
			{
				baseObject.Group = null;
			}
		}

		/// <summary>
		/// The group's document; a group given its document (as the loader does for a foil read from a file)
		/// hands it on to its members, as on deserialization.
		/// </summary>
		public override Document Document
		{
			get { return base.Document; }
			set
			{
				base.Document = value;
				foreach (IBaseObject member in this.baseObjectList)
				{
					BaseObject baseObject = member as BaseObject;
					if (baseObject != null && baseObject.Document != value)
					{
						baseObject.Document = value;
					}
				}
			}
		}

		public override void OnDeserialization(object sender)
		{
			base.OnDeserialization(sender);
			foreach (IBaseObject member in this.baseObjectList)
			{
				BaseObject baseObject = member as BaseObject;
				if (baseObject != null)
				{
					baseObject.Document = this.Document;
					if (this.groupsMembers)
					{
						baseObject.Group = this;
					}
				}
			}
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			return nameCase == TypeNameCase.Plural ? ResourceHelper.GetString("BGroup.Plural") : ResourceHelper.GetString("BGroup.Singular");
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("GroupsMembers", this.groupsMembers);
			info.AddValue("BaseObjectList", this.baseObjectList);
		}
	}
}
