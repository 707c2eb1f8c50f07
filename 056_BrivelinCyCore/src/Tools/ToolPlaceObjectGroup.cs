using System;
using System.Collections.Generic;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Groups;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Places the content of an object group file (*.cyo, read by <see cref="ObjectGroupLoader"/>)
	/// in the document: the objects hang at the cursor by the origin they were saved with, and each
	/// click inserts a fresh copy of them into the foil there. The inserted objects are members of
	/// a <see cref="BBaseObjectGroup"/> until the group is dissolved right after the insert, which
	/// takes them from their saved placement into the placed one.
	/// </summary>
	public class ToolPlaceObjectGroup : ToolOnePoint, IFileBasedTool
	{
		private string fileName;
		private Vector3 referencePoint = new Vector3();

		public ToolPlaceObjectGroup(Document doc, BFoil foil)
			: base(doc, foil, ResourceHelper.GetString("ToolPlaceObjectGroup.UndoText"), null, ExclusiveMode.Exclusive)
		{
		}

		/// <summary>
		/// The object group file being placed.
		/// </summary>
		public string FileName
		{
			get { return this.fileName; }
		}

		/// <summary>
		/// Reads the file; its objects hang at the cursor.
		/// </summary>
		public void Initialize(string fileName)
		{
			this.fileName = fileName;
			BBaseObjectGroup group = this.LoadGroup();
			if (group == null)
			{
				return;
			}

			this.referencePoint = new Vector3(group.SavedGroup.Transformation.Origin);
			if (group.BaseObjectList.Count > 0)
			{
				this.cursor = new CursorBaseObject(this, group.BaseObjectList, this.referencePoint);
			}
		}

		/// <summary>
		/// A new group of new objects read from the file (the members know their group); null
		/// when the file cannot be read.
		/// </summary>
		protected virtual BBaseObjectGroup LoadGroup()
		{
			if (string.IsNullOrEmpty(this.fileName))
			{
				return null;
			}

			ObjectGroupLoader loader = null;
			IORegister register = IOManager.IORegistry[CyFileType.ObjectGroups];
			if (register != null)
			{
				loader = register.FindLoaderByExtension(this.fileName) as ObjectGroupLoader;
			}
			PersistentObjectGroup savedGroup = (loader ?? new ObjectGroupLoader()).Load(this.fileName, false);
			if (savedGroup == null)
			{
				return null;
			}

			BBaseObjectGroup group = new BBaseObjectGroup(this.document, savedGroup);
			group.Transformation.Matrix = new Matrix4(savedGroup.Transformation);
			foreach (IGroupableBaseObject element in savedGroup.ElementList)
			{
				BaseObject member = element as BaseObject;
				if (member == null)
				{
					continue;
				}
				member.Document = this.document;
				group.AddBaseObject(member);
			}
			foreach (IBaseObject member in group.BaseObjectList)
			{
				((BaseObject)member).AfterGroupSerialization(group);
			}
			return group;
		}

		/// <summary>
		/// Inserts a new copy of the objects with the saved origin at the point.
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			BBaseObjectGroup group = this.LoadGroup();
			if (group == null || group.BaseObjectList.Count == 0)
			{
				return Result.Abort;
			}

			// the group is dissolved: the members that are taken out of it as free objects are
			// inserted and go into the placement of the placed group
			group.Transformation.Move(this.currentPoint - this.referencePoint);
			BaseObjectCollList members = new BaseObjectCollList();
			foreach (IBaseObject member in group.BaseObjectList)
			{
				if (((BaseObject)member).Dissolve)
				{
					// an object of its own: the file's objects carry the identities they were saved with
					((BaseObject)member).UpdateObjectGuid();
					members.Add(member);
				}
			}
			this.document.Insert(members, this.foil ?? this.document.FoilShell, this.undoText);
			foreach (IBaseObject member in members)
			{
				((BaseObject)member).AfterGroupsElementDocInserted();
			}
			foreach (IBaseObject member in members)
			{
				((BaseObject)member).FinalizeGroupDissolving(true);
			}
			foreach (IBaseObject member in members)
			{
				BaseObject baseObject = (BaseObject)member;
				group.RemoveBaseObject(baseObject);
				baseObject.AfterGroupDissolved();
			}

			this.resultingObject = members;
			return Result.GoOn;
		}
	}
}
