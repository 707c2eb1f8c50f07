namespace Torvolio.CyCore.Editing.AssignProperties
{
	using System;
	using System.Windows.Forms;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyMath;
	using Application = Torvolio.CyCore.Application;

	/// <summary>
	/// Lets the user pick, with the mouse, the objects properties are assigned to: each click on an
	/// object of the target type adds it to (or, clicked again, removes it from) the target list
	/// and the selection. Enter (or Done) ends the picking and hands the result back to the tool
	/// below, Escape cancels it.
	/// </summary>
	public class ToolSelectTarget : Tool
	{
		private readonly Type targetType;
		private readonly BaseObjectCollList targetObjects;

		public ToolSelectTarget(Document doc, Type targetType, BaseObjectCollList targetObjects)
			: base(doc, null, null, null, Tool.ExclusiveMode.Nestable)
		{
			this.targetType = targetType ?? typeof(BaseObject);
			this.targetObjects = targetObjects ?? new BaseObjectCollList();
			this.restrictToWorkingPlane = false;
			this.flags |= ToolFlags.DoneByEnter | ToolFlags.NoPointConstruction;
		}

		/// <summary>
		/// The objects picked so far.
		/// </summary>
		public BaseObjectCollList TargetObjects
		{
			get { return this.targetObjects; }
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			ViewMapGeo viewMap = this.currentViewMap as ViewMapGeo;
			if (viewMap == null)
			{
				return Result.GoOn;
			}

			TypeList types = new TypeList();
			types.Add(this.targetType);
			ObjectDetectionArgs args = new ObjectDetectionArgs(types);
			args.UpdateHitRadius(viewMap);
			BaseObject picked = viewMap.ObjectUnderCursor(this.currentPixPoint, args) as BaseObject;
			if (picked == null)
			{
				return Result.GoOn;
			}

			if (this.targetObjects.Contains(picked))
			{
				this.targetObjects.Remove(picked);
			}
			else
			{
				this.targetObjects.Add(picked);
			}

			// the selection shows the picked objects
			SelectionList selection = new SelectionList();
			foreach (IBaseObject target in this.targetObjects)
			{
				selection.Add(new Selection((BaseObject)target, 0.0));
			}
			this.document.SelectObjects(selection, true);
			return Result.GoOn;
		}

		public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			if (e.KeyCode == Keys.Enter)
			{
				return Result.Done;
			}
			return base.OnKeyDown(sender, e, viewMap);
		}

		public override void SetStatusbarText()
		{
			Application.StatusbarText = string.Format(ResourceHelper.GetString("ToolSelectTarget.StatusText"), this.targetObjects.Count);
		}
	}
}
