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
	/// whose answer does not mean going on (see Kind) is taken off the stack (a done to a point only when the tool's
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
				case Tool.ExclusiveMode.On: case Tool.ExclusiveMode.ExclusiveToSplines:
				case Tool.ExclusiveMode.ExclusivePrim: case Tool.ExclusiveMode.Document: case Tool.ExclusiveMode.Commanded:
				case Tool.ExclusiveMode.ByType: case Tool.ExclusiveMode.Both: case Tool.ExclusiveMode.Active:
				case Tool.ExclusiveMode.SingleExclusive:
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
				// An object chosen by a nested tool goes to the tool below it, as does a nested selection tool
				// that ends done holding itself as its pick (the roof, plane and beam selection tools).
				if (Kind(result) == Tool.Result.Object || (Kind(result) == Tool.Result.Done && tool.ResultingObject == tool))
				{
					next.ResultingObject = tool.ResultingObject;
				}

				next.OnDataReceived(result);
				next.OnActivate();
				// ... and the tool below takes it over.
				if (Kind(result) == Tool.Result.Object)
				{
					this.Handle(next.TransferObject());
				}
				// A point construction tool hands its point to the tool it was started from.
				if (Kind(result) == Tool.Result.Point && tool.CurrentPoint != null)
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
		/// What an answer of a tool means to the stack: the tools answer under names of their own, each
		/// meaning that the tool goes on, is done or aborted, or ends with an object or a point.
		/// </summary>
		public static Tool.Result Kind(Tool.Result result)
		{
			switch (result)
			{
				case Tool.Result.Processed: case Tool.Result.OK: case Tool.Result.None: case Tool.Result.eOk:
				case Tool.Result.proceed: case Tool.Result.rOK: case Tool.Result.Error: case Tool.Result.Ok:
				case Tool.Result.CONTINUE: case Tool.Result.Processing: case Tool.Result.Fail:
				case Tool.Result.Continue: case Tool.Result.ErrorState: case Tool.Result.NotAppropriateTarget:
				case Tool.Result.invalidState: case Tool.Result.Transfer: case Tool.Result.NoAction:
				case Tool.Result.InProgress: case Tool.Result.TransferPointProcessed:
				case Tool.Result.TransferPointError: case Tool.Result.Failed: case Tool.Result.DONT_CARE:
				case Tool.Result.IsRunning: case Tool.Result.Invalid: case Tool.Result.Idle:
				case Tool.Result.NoData: case Tool.Result.Repeat: case Tool.Result.Nothing: case Tool.Result.Next:
				case Tool.Result.FAILURE: case Tool.Result.NotFinished: case Tool.Result.NOK:
				case Tool.Result.redrawAllViews: case Tool.Result.Running: case Tool.Result.failure:
				case Tool.Result.continueCall: case Tool.Result.ContinueInput: case Tool.Result.Ignore:
				case Tool.Result.Failure: case Tool.Result.Wait: case Tool.Result.FirstPointFinished:
				case Tool.Result.Hold: case Tool.Result.ConsumeEvent: case Tool.Result.Handling:
				case Tool.Result.Retry: case Tool.Result.NotDone: case Tool.Result.Standard:
				case Tool.Result.HadSideEffects: case Tool.Result.NOP: case Tool.Result.ProcessMouse:
				case Tool.Result.Successful: case Tool.Result.success: case Tool.Result.ok:
					return Tool.Result.GoOn;
				case Tool.Result.Finished: case Tool.Result.FINISH: case Tool.Result.eTerminateTool:
				case Tool.Result.rFinish: case Tool.Result.End: case Tool.Result.Finish: case Tool.Result.Success:
				case Tool.Result.CalledEndToolAutomatically:
				case Tool.Result.Completed: case Tool.Result.Complete:
				case Tool.Result.NORMAL_FINISH: case Tool.Result.FINISHED_FOR_GOOD: case Tool.Result.IsDone:
				case Tool.Result.NextTool: case Tool.Result.DataReceived: case Tool.Result.JobOverNoAbort:
				case Tool.Result.SUCCESS: case Tool.Result.FINISHED:
				case Tool.Result.ThreeClicksAreClosed: case Tool.Result.completed: case Tool.Result.toolDone:
				case Tool.Result.DataReceivedAbortCurrActionAndFinish: case Tool.Result.Succeeded:
				case Tool.Result.Handled: case Tool.Result.Close: case Tool.Result.rDone:
				case Tool.Result.SuccessFinished: case Tool.Result.DoneAccepted: case Tool.Result.ObjectTransferred:
				case Tool.Result.Good:
					return Tool.Result.Done;
				case Tool.Result.DeleteLast: case Tool.Result.USER_ABORT: case Tool.Result.ERROR:
				case Tool.Result.CANCEL: case Tool.Result.Cancel: case Tool.Result.ABORT:
				case Tool.Result.JobOverWithHardAbort: case Tool.Result.Discard: case Tool.Result.InternalError:
				case Tool.Result.CancelTransfer: case Tool.Result.Aborted: case Tool.Result.DESCRIBED_CANCEL:
				case Tool.Result.error: case Tool.Result.cancel: case Tool.Result.Done_Ignoring:
				case Tool.Result.canceled: case Tool.Result.ForcePop: case Tool.Result.Canceled:
				case Tool.Result.Escape: case Tool.Result.CancelSilent: case Tool.Result.ReExecute:
				case Tool.Result.AbortedWithReset: case Tool.Result.Reset:
					return Tool.Result.Abort;
				case Tool.Result.CHOOSE_FINISH: case Tool.Result.JobOverWithResult: case Tool.Result.DATA:
				case Tool.Result.leaveObject: case Tool.Result.ObjectFound: case Tool.Result.ResultingObject:
					return Tool.Result.Object;
				case Tool.Result.NewOperation: case Tool.Result.YesPointFree:
					return Tool.Result.Point;
			}
			return result;
		}

		/// <summary>
		/// Takes the active tool off the stack when its answer ends it.
		/// </summary>
		private Tool.Result Handle(Tool.Result result)
		{
			if (Kind(result) != Tool.Result.GoOn && !this.IsEmpty)
			{
				this.Pop(result);
			}

			return result;
		}

		/// <summary>
		/// Takes the tool off the stack when its answer to a point ends it. A Done ends the tool only
		/// when the tool's own MouseDownResult says that its points are complete, or when a selection tool
		/// holds itself as its pick (the roof, plane and beam selection tools): a tool that answers Done to each
		/// point and has started its input anew (the 2D circle, arc and ellipse tools after each shape)
		/// goes on.
		/// </summary>
		public Tool.Result HandlePoint(Tool tool, Tool.Result result)
		{
			this.waiting = null;
			if (Kind(result) == Tool.Result.Done && tool != null && tool.ResultingObject != tool && Kind(tool.MouseDownResult()) == Tool.Result.GoOn)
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
			if (tool == null)
			{
				return Tool.Result.GoOn;
			}
			Tool.Result result = tool.OnKeyDown(sender, e, viewMap);
			// A key that aborts the tool (Escape) runs its cancel step, Finish(true), as the Cancel entry
			// does; a tool that took itself off the stack there is not taken off again.
			if (Kind(result) == Tool.Result.Abort)
			{
				tool.Finish(true);
				if (this.Peek() != tool)
				{
					return result;
				}
			}
			return this.Handle(result);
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
