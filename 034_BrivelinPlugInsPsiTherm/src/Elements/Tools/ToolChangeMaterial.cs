/*
 * Two-step tool that copies the material of one superelement to others. In state 0, hovering over
 * a SuperElementPoly or SuperElementRect highlights it, and a click makes it the source. In state
 * 1, each click adds the hovered element to the targets or removes it again. When the base key
 * handling reports FINISHED, ApplyMaterial copies the source's material values and index to every
 * target between InitializeUpdate and FinalizeUpdate. Highlights are tracked in isHighlightedObjs
 * and cleared on deactivation; the mouse cursor is an arrow over a pickable element and No
 * elsewhere.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Resources;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Torvolio.CyCore.Collections;
using Brivelin.PlugIns.PsiTherm.Elements.Tools;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	public class ToolChangeMaterial : Tool
	{
		public BaseObject ObjUnderCursor
		{
			get
			{
				return this.hovering;
			}
		}
		public ToolChangeMaterial(IViewMap viewMap, Document doc, BFoil foil, string undoText, Tool.ExclusiveMode exclusiveMode) : base(doc, foil, undoText, null, exclusiveMode)
		{
			exclusivityMode = ExclusiveMode.None;
			// Only these two types are detected under the cursor; OnMouseMove copies this list
			// into the detection arguments.
			this.includeTypes.Add(typeof(SuperElementPoly));
			this.includeTypes.Add(typeof(SuperElementRect));
			startViewMap = viewMap;
			document.SelectedObjectsWithDragging = false;
			Cursor = null;
			SnapDynamicReferenceLines = false;
			this.UpdateCursor();
		}

		public override void SetStatusbarText()
		{
			switch (this.state)
			{
			case 1:
				Torvolio.CyCore.Application.StatusbarText = Strings.strEditMaterialTrans02 + A.ZT.L(60433) + Strings.strStatusToolDoneByEnter;
				return;
			default:
				Torvolio.CyCore.Application.StatusbarText = Strings.strEditMaterialTrans01;
				return;
			}
		}

		public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
		{
			base.ModifyCursorOnReplace(viewMap);
		}

		public override Tool.Result OnMouseLeave(object sender, EventArgs e, IViewMapGeo viewMap)
		{
			this.hovering = null;
			this.UpdateCursor();
			return base.OnMouseLeave(sender, e, viewMap);
		}

		public override Tool.Result OnMouseEnter(object sender, EventArgs e, IViewMapGeo viewMap)
		{
			this.UpdateCursor();
			return base.OnMouseEnter(sender, e, viewMap);
		}

		public override Tool.Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			try
			{
				Tool.Result result = base.OnMouseMove(sender, e, viewMap);
				// While a button is held, hovering is not updated.
				if (e.Button != 0)
				{
					return Tool.Result.OK;
				}
				// Kept so the cursor is only refreshed when the hovered element changes.
				BaseObject objUnderCursor = this.ObjUnderCursor;
				this.GetObjectsToHighlight();
				ObjectDetectionArgs objectDetectionArgs = new ObjectDetectionArgs();
				objectDetectionArgs.IncludeTypes.AddRange(this.includeTypes);
				objectDetectionArgs.ActiveFoil = foil;
				BaseObjectCollList baseObjectCollList = viewMap.ObjectsUnderCursor(new Point(e.X, e.Y), objectDetectionArgs);
				if (this.state == 0)
				{
					// In state 0 the highlight follows the first element found, and the previous
					// one loses it.
					if (baseObjectCollList != null && baseObjectCollList.Count > 0)
					{
						this.SetHighlighted(false, this.hovering);
						this.hovering = (baseObjectCollList[0] as BaseObject);
						this.SetHighlighted(true, this.hovering);
					}
					else
					{
						this.SetHighlighted(false, this.hovering);
						this.hovering = null;
					}
				}
				else if (baseObjectCollList != null && baseObjectCollList.Count > 0)
				{
					// In state 1 the source is not taken as hovered, so moving over it does not
					// offer it as a target and the cursor shows No.
					if (baseObjectCollList[0] != this.secondHovering)
					{
						this.hovering = (baseObjectCollList[0] as BaseObject);
					}
					else
					{
						this.hovering = null;
						this.UpdateCursor();
						return Tool.Result.OK;
					}
				}
				else
				{
					this.hovering = null;
				}
				if (this.ObjUnderCursor != objUnderCursor)
				{
					this.UpdateCursor();
				}
				return Tool.Result.OK;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return Tool.Result.NOK;
			}
		}

		private void UpdateCursor()
		{
			if (this.ObjUnderCursor != null)
			{
				this.currentViewMap.ViewForm.Cursor = Cursors.Arrow;
				return;
			}
			this.currentViewMap.ViewForm.Cursor = Cursors.No;
		}

		private void SetHighlighted(bool highlighted, BaseObject obj)
		{
			bool flag = obj == null;
			if (!flag)
			{
				BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
				baseObjectCollList.Add(obj);
				this.SetHighlighted(highlighted, baseObjectCollList);
			}
		}

		private void SetHighlighted(bool highlighted, BaseObjectCollList objects)
		{
			// View managers are re-enabled only if this call disabled them, so a call made while
			// they are already disabled leaves them disabled.
			bool disabledHere = this.document.DisableAllViewMans(ViewManEnableToggleFlags.Elements);
			BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
			foreach (BaseObject baseObject in objects)
			{
				if (this.isHighlightedObjs.Contains(baseObject))
				{
					if (!highlighted)
					{
						baseObjectCollList.Add(baseObject);
					}
				}
				else if (highlighted)
				{
					this.isHighlightedObjs.Add(baseObject);
				}
				// An element whose highlight changes is taken out of the view managers and put
				// back so they pick up the new state; unchanged ones are left alone.
				if (baseObject.IsHighlighted != highlighted)
				{
					this.document.ViewManRemove(baseObject as BaseObject, false);
					baseObject.IsHighlighted = highlighted;
					this.document.ViewManInsert(baseObject as BaseObject, false);
				}
			}
			// Removals are collected and done after the loop because OnDeactivate passes
			// isHighlightedObjs itself as objects, which must not change while being enumerated.
			foreach (IBaseObject obj in baseObjectCollList)
			{
				this.isHighlightedObjs.Remove(obj);
			}
			if (disabledHere)
			{
				this.document.EnableAllViewMans(true);
			}
		}

		public override void OnDeactivate()
		{
			base.OnDeactivate();
			this.SetHighlighted(false, this.isHighlightedObjs);
		}

		private BaseObjectCollList GetObjectsToHighlight()
		{
			BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
			// The source comes first, followed by all targets.
			if (this.secondHovering != null)
			{
				baseObjectCollList.Add(this.secondHovering);
			}
			baseObjectCollList.AddRange(this.targetObjects);
			return baseObjectCollList;
		}

		protected override Tool.Result TransferPoint(Vector3 point)
		{
			// Clicks change nothing unless the tool started in a ViewManGraphics view manager, and
			// the base handler is then not called either.
			if (!(startViewMap.ViewMan is ViewManGraphics))
			{
				return Tool.Result.OK;
			}
			// The base result is returned only when the code below throws.
			Tool.Result baseResult = base.TransferPoint(point);
			try
			{
				if (this.ObjUnderCursor != null)
				{
					if (this.state == 0)
					{              
						// The hovered element becomes the source and stays highlighted while
						// targets are picked.
						this.state = 1;
						this.SetHighlighted(true, this.hovering);
						this.secondHovering = this.ObjUnderCursor;
					}
                    else if (this.state == 1)
					{
						// Clicking a target again removes it and drops its highlight.
						if (!this.targetObjects.Contains(this.hovering))
						{
							this.targetObjects.Add(this.hovering);
						}
						else
						{
							this.targetObjects.Remove(this.hovering);
							this.SetHighlighted(false, this.hovering);
						}
						// Re-highlights the source and all targets; elements already highlighted
						// are not reinserted.
						this.SetHighlighted(true, this.GetObjectsToHighlight());
					}
				}
				return Tool.Result.OK;
			}
			catch (BaseException)
			{
				return baseResult;
			}
			catch (Exception value2)
			{
				Logging.Log(this, A.ZT.L(60438), value2, LoggingType.Error);
				return baseResult;
			}
		}

		public override Tool.Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			Tool.Result result = base.OnKeyDown(sender, e, viewMap);
			Tool.Result result2;
			// Kinds are compared through ToolStack.Kind, so any result of the FINISHED kind
			// applies the material.
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.FINISHED))
			{
				this.ApplyMaterial();
				result2 = Tool.Result.FINISHED;
			}
			else
			{
				result2 = result;
			}
			return result2;
		}

		private void ApplyMaterial()
		{
			BaseObjectCollList baseObjectCollList = null;
			try
			{
				// The list from InitializeUpdate is handed back to FinalizeUpdate for the same
				// targets; with no targets the loops do nothing but the update is still opened and
				// closed.
				baseObjectCollList = base.Document.InitializeUpdate(targetObjects, Strings.strEditMaterialTrans, false);
				ISuperElement super = this.secondHovering as ISuperElement;
				ISuperElement super2;
				foreach (IBaseObject sourceObject in targetObjects)
				{
					super2 = sourceObject as ISuperElement;
					if (super2 != null)
					{
						// Material values are copied first, then the index, so the target selects
						// the same entry in its copied list; targets that are not superelements
						// are skipped.
						super.SuperProps.Materials.CopyValuesTo(super2.SuperProps.Materials);
						super2.SuperProps.MaterialIndex = super.SuperProps.MaterialIndex;
					}
				}
				foreach (BaseObject baseObject in targetObjects)
				{
					baseObject.FireAppliedData(new AppliedDataEventArgs(baseObject.Properties, null));
				}
				base.Document.FinalizeUpdate(targetObjects, baseObjectCollList);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.ToString(), LoggingType.Error);
				// If the update was opened, it is still closed after a failure, and a failure
				// there is only logged.
				if (baseObjectCollList != null)
				{
					try
					{
						base.Document.FinalizeUpdate(targetObjects, baseObjectCollList);
					}
					catch (Exception ex2)
					{
						Logging.Log(this, ex2.ToString(), LoggingType.Error);
					}
				}
			}
		}

		private BaseObject hovering;

		private BaseObject secondHovering;

		/// <summary>
		/// 0 while picking the source, 1 while picking targets; nothing in this class sets it back
		/// to 0.
		/// </summary>
		private int state;

		private TypeList includeTypes = new TypeList();

        private BaseObjectCollList isHighlightedObjs = new BaseObjectCollList();

        private BaseObjectCollList targetObjects = new BaseObjectCollList();

		public class EventArgsSourceObject : EventArgs
		{
			public BaseObject SourceObject
			{
				get
				{
					return this.sourceObject;
				}
				set
				{
					this.sourceObject = value;
				}
			}

			private BaseObject sourceObject;
		}
	}
}
