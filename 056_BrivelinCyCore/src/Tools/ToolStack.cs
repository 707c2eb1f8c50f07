using System;
using Torvolio.CyMath;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// The running tools of a document. The top tool gets the views' mouse and key events; a tool
	/// that answers other than GoOn is taken off the stack (a Done to a point only when the tool's
	/// MouseDownResult agrees, see HandlePoint), and the tool under it gets the result
	/// (a point or an object of a nested point-construction tool) and becomes active again. An
	/// exclusive tool ends all running tools when it is pushed (not the tool pushed right before it to wait
	/// for its result); a nestable tool runs on top of them.
	/// </summary>
	public class ToolStack
	{
		private readonly Document document;
		private readonly List<Tool> tools;
		// A tool pushed without abortExclusive, until the next push or point: the tool pushed right after it (a
		// chooser handing it a plane or an object) runs on top of it even when exclusive.
		private Tool waiting;

		public ToolStack(Document document)
		{
			this.document = document;
			this.tools = new List<Tool>();
		}

		public Document Document
		{
			get { return this.document; }
		}

		public bool IsEmpty
		{
			get { return this.tools.Count == 0; }
		}

		public int Count
		{
			get { return this.tools.Count; }
		}

		/// <summary>
		/// The active tool, null when no tool runs.
		/// </summary>
		public Tool Peek()
		{
			return this.tools.Count > 0 ? this.tools[this.tools.Count - 1] : null;
		}

		public void Push(Tool tool)
		{
			this.Push(tool, true);
		}

		/// <summary>
		/// Starts the tool. With abortExclusive, an exclusive tool first ends all running tools;
		/// otherwise (and for a nestable tool) the running tool pauses under it.
		/// </summary>
		public void Push(Tool tool, bool abortExclusive)
		{
			if (tool == null)
			{
				throw new BaseArgumentNullException("tool");
			}

			if (abortExclusive && IsExclusive(tool.ExclusivityMode) && this.waiting != this.Peek())
			{
				this.AbortAllTools();
			}
			this.waiting = abortExclusive ? null : tool;

			Tool current = this.Peek();
			if (current != null)
			{
				current.OnDeactivate();
			}

			this.tools.Add(tool);
			tool.OnActivate();
		}

		/// <summary>
		/// Exclusive and the modes under which the tools are started to run alone (the other modes nest).
		/// </summary>
		private static bool IsExclusive(Tool.ExclusiveMode mode)
		{
			switch (mode)
			{
				case Tool.ExclusiveMode.Exclusive: case Tool.ExclusiveMode.Restricted: case Tool.ExclusiveMode.HIGHLIGHT:
				case Tool.ExclusiveMode.IGNORE_OTHERS: case Tool.ExclusiveMode.standard: case Tool.ExclusiveMode.Success:
				case Tool.ExclusiveMode.Normal: case Tool.ExclusiveMode.Foundation: case Tool.ExclusiveMode.ExclusiveOfRZ:
				case Tool.ExclusiveMode.DialogsOnly: case Tool.ExclusiveMode.normal: case Tool.ExclusiveMode.loop:
				case Tool.ExclusiveMode.eFull: case Tool.ExclusiveMode.disableAll: case Tool.ExclusiveMode.With:
				case Tool.ExclusiveMode.WindowsMouseEvents: case Tool.ExclusiveMode.UserActionExclusiveMoves:
				case Tool.ExclusiveMode.SingleShot: case Tool.ExclusiveMode.Single: case Tool.ExclusiveMode.SelectRequested:
				case Tool.ExclusiveMode.On: case Tool.ExclusiveMode.MODAL: case Tool.ExclusiveMode.ExclusiveToSplines:
				case Tool.ExclusiveMode.ExclusivePrim: case Tool.ExclusiveMode.Document: case Tool.ExclusiveMode.Commanded:
				case Tool.ExclusiveMode.ByType: case Tool.ExclusiveMode.Both: case Tool.ExclusiveMode.Active:
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Takes the active tool off the stack; the tool under it gets the result and becomes active.
		/// </summary>
		public Tool Pop(Tool.Result result)
		{
			Tool tool = this.Peek();
			if (tool == null)
			{
				return null;
			}

			this.tools.RemoveAt(this.tools.Count - 1);
			tool.OnDeactivate(result);

			Tool next = this.Peek();
			if (next != null)
			{
				// An object chosen by a nested tool goes to the tool below it.
				if (result == Tool.Result.Object)
				{
					next.ResultingObject = tool.ResultingObject;
				}

				next.OnDataReceived(result);
				next.OnActivate();
				// ... and the tool below takes it over.
				if (result == Tool.Result.Object)
				{
					this.Handle(next.TransferObject());
				}
				// A point construction tool hands its point to the tool it was started from.
				if (result == Tool.Result.Point && tool.CurrentPoint != null)
				{
					next.CurrentTransferPoint = new Vector3(tool.CurrentPoint);
					this.HandlePoint(next, next.TransferPoint());
				}
			}

			return tool;
		}

		/// <summary>
		/// Ends every running tool (top first) as aborted.
		/// </summary>
		public void AbortAllTools()
		{
			while (this.tools.Count > 0)
			{
				Tool tool = this.Peek();
				try
				{
					tool.UpdateAllViews(ViewUpdateReason.ClearCursor);
					tool.Finish(true);
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex.StackTrace, LoggingType.Error);
				}

				this.tools.RemoveAt(this.tools.Count - 1);
				tool.OnDeactivate(Tool.Result.Abort);
			}
		}

		/// <summary>
		/// Takes the active tool off the stack when its answer ends it.
		/// </summary>
		private Tool.Result Handle(Tool.Result result)
		{
			if (result != Tool.Result.GoOn && !this.IsEmpty)
			{
				this.Pop(result);
			}

			return result;
		}

		/// <summary>
		/// Takes the tool off the stack when its answer to a point ends it. A Done ends the tool only
		/// when the tool's own MouseDownResult says that its points are complete: a tool that answers
		/// Done to each point and has started its input anew (the 2D circle, arc and ellipse tools
		/// after each shape) goes on.
		/// </summary>
		public Tool.Result HandlePoint(Tool tool, Tool.Result result)
		{
			this.waiting = null;
			if (result == Tool.Result.Done && tool != null && tool.MouseDownResult() == Tool.Result.GoOn)
			{
				return result;
			}

			return this.Handle(result);
		}

		#region events of the views

		public Tool.Result OnMouseEnter(object sender, EventArgs e, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			return tool != null ? this.Handle(tool.OnMouseEnter(sender, e, viewMap)) : Tool.Result.GoOn;
		}

		public Tool.Result OnMouseLeave(object sender, EventArgs e, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			return tool != null ? this.Handle(tool.OnMouseLeave(sender, e, viewMap)) : Tool.Result.GoOn;
		}

		public Tool.Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			return tool != null ? this.Handle(tool.OnMouseMove(sender, e, viewMap)) : Tool.Result.GoOn;
		}

		public Tool.Result OnMouseDown(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			return tool != null ? this.HandlePoint(tool, tool.OnMouseDown(sender, e, viewMap)) : Tool.Result.GoOn;
		}

		public Tool.Result OnMouseUp(object sender, MouseEventArgs e, IViewMapGeo viewMap, ContextMenu contextMenu)
		{
			Tool tool = this.Peek();
			return tool != null ? this.HandlePoint(tool, tool.OnMouseUp(sender, e, viewMap, contextMenu)) : Tool.Result.GoOn;
		}

		public Tool.Result OnMouseWheel(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			return tool != null ? this.Handle(tool.OnMouseWheel(sender, e, viewMap)) : Tool.Result.GoOn;
		}

		public Tool.Result OnDoubleClick(object sender, EventArgs e, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			return tool != null ? this.Handle(tool.OnDoubleClick(sender, e, viewMap)) : Tool.Result.GoOn;
		}

		public Tool.Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			return tool != null ? this.Handle(tool.OnKeyDown(sender, e, viewMap)) : Tool.Result.GoOn;
		}

		public Tool.Result OnKeyUp(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			return tool != null ? this.Handle(tool.OnKeyUp(sender, e, viewMap)) : Tool.Result.GoOn;
		}

		public void DrawCursor(Graphics graphics, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			if (tool != null)
			{
				tool.DrawCursor(graphics, viewMap, null);
			}
		}

		public void ReplaceCursor(Graphics graphics, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			if (tool != null)
			{
				tool.ReplaceCursor(graphics, viewMap);
			}
		}

		public void ClearCursor(Graphics graphics, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			if (tool != null)
			{
				tool.ClearCursor(graphics, viewMap);
			}
		}

		public void DrawOldCursor(Graphics graphics, IViewMapGeo viewMap)
		{
			Tool tool = this.Peek();
			if (tool != null)
			{
				tool.DrawOldCursor(graphics, viewMap);
			}
		}

		/// <summary>
		/// Tells every running tool that the view map's view closed.
		/// </summary>
		public void NotifyViewClosed(IViewMap viewMap)
		{
			foreach (Tool tool in this.tools.ToArray())
			{
				tool.NotifyViewClosed(viewMap);
			}
		}

		#endregion
	}
}
