/*
 * A mirror tool that, when a copy is wanted, mirrors clones of the selected objects, including
 * clones of their AEC child elements; without a copy it uses the base tool. Without atAxis the
 * center is the first object's 2D center, and the mirrored copies go into the copy buffer. With
 * atAxis the copies are inserted into the first object's foil. The mirroring runs inside one
 * opened undo entry.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using System;

namespace Torvolio.CaltaRa.Mirror
{
	public class ToolMirrorAECElement : ToolMirror
	{
		public ToolMirrorAECElement(IViewMap viewMap, Document doc, BFoil foil, Torvolio.CyCore.Cursors.Cursor cursor, bool atAxis, bool createCopy)
			: base(viewMap, doc, foil, cursor, atAxis, createCopy)
		{
		}

		protected override void MirrorObject()
		{
			try
			{
				if (!createCopy)
				{
					base.MirrorObject();
				}
				else
				{
					if (!atAxis)
					{
						center = new Vector3(objects[0].GetPoly2D((ViewMan2D)startViewMap.ViewMan).GetCenter());
					}
					BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
					// The first list holds every clone, cloned children included; the second holds
					// only the top-level clones. Cloned children are attached to their cloned
					// parent without their own undo records.
					BaseObjectCollList baseObjectCollList2 = new BaseObjectCollList();
					foreach (IBaseObject @object in objects)
					{
						ICloneable cloneable = (ICloneable)@object;
						BaseObject baseObject = cloneable.Clone() as BaseObject;
						baseObjectCollList.Add(baseObject);
						baseObjectCollList2.Add(baseObject);
						if (cloneable is AECElement aECElement)
						{
							AECElement aECElement2 = (AECElement)(object)baseObject;
							foreach (Torvolio.CaltaRa.Elements.IAECElement child in aECElement.Children)
							{
								AECElement aECElement3 = (AECElement)((ICloneable)child).Clone();
								aECElement2.AddChildElement(aECElement3, undoRedo: false);
								baseObjectCollList.Add(aECElement3);
							}
						}
					}
					// the entry holds the inserted copies (its text: insert mirrored object), so Undo takes them out
					document.DocUndoManager.OpenEntry(UndoManager.UndoType.Inserted, Torvolio.CyCore.ResourceHelper.GetString("strInsertMirroredObject"));
					if (!atAxis)
					{
						document.MirrorObjects(baseObjectCollList, center, Axis, createUndoEntry: false);
						Torvolio.CyCore.Application.CopyBuffer.Clear();
						Torvolio.CyCore.Application.CopyBuffer.AddRange(baseObjectCollList);
					}
					else
					{
						// Only the top-level clones are passed to MirrorObjects here, while all
						// clones, children included, have their solids rebuilt and are inserted.
						document.MirrorObjects(baseObjectCollList2, center, Axis, createUndoEntry: false);
						foreach (BaseObject item in baseObjectCollList)
						{
							if (item is BConstructionalElement bConstructionalElement)
							{
								bConstructionalElement.ConstructSolidGeometry();
							}
						}
						document.Insert(baseObjectCollList, objects[0].Foil, Document.UndoMode.Normal);
					}
					document.DocUndoManager.CloseEntry();
				}
			}
			catch (Exception ex)
			{
				// Exceptions are caught, and the message is logged only at the Debug logging
				// level.
				if (GlobalConfig.LoggingLevel == LoggingLevelType.Debug)
				{
					Logging.Log(this, ex.Message);
				}
			}
		}
	}
}
