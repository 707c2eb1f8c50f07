/*
 * Returns the midpoint of two points picked with a rubber-line cursor; the base ToolTwoPoints does
 * the picking itself. Each stage of the tool also raises a static event shared by all instances.
 * initCursor fires in the constructor, and mouseMove and mouseMoved fire before and after the base
 * mouse handling. modifyCursorOnReplace and transferPoint fire on cursor updates and clicks.
 * finished fires both when the midpoint is made and when Finish runs.
 */
using System;
using System.Windows.Forms;

using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Cursors.PointConstruction;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.PrilaZo;


namespace Torvolio.CyCore.Tools.PointConstruction
{
	/// <summary>
	/// Summary description for ToolMidPoint.
	/// </summary>
	public class ToolMidPoint : ToolTwoPoints 
	{
        /// <summary>
        /// point is set only for transferPoint and for the finished event that carries the
        /// midpoint. viewMap is set only for the cursor and mouse events. The finished event from
        /// Finish has a null point and carries the aborted flag in finshedAborted.
        /// </summary>
        public class EventHandlerArgs
        {
            public eEventType type;
            public Vector3 point;
            public bool finshedAborted;
            public IViewMapGeo viewMap;

            public EventHandlerArgs(eEventType t, Vector3 point, bool finshedAborted, IViewMapGeo viewMap)
            {
                type = t;
                this.point = point;
                this.finshedAborted = finshedAborted;
                this.viewMap = viewMap;
            }
        }
        public delegate void ToolMidPointEventHandler(object sender, EventHandlerArgs args);
        public enum eEventType { nothing, modifyCursorOnReplace, transferPoint, finished, mouseMove, mouseMoved, initCursor };
        /// <summary>
        /// Because the field is static, one handler list serves every instance, and handlers stay
        /// attached until removed. Handlers can tell instances apart by the sender argument.
        /// </summary>
        private static ToolMidPointEventHandler OnToolMidPointHandler;

        public static event ToolMidPointEventHandler OnToolMidPointEvent
        {
            add { OnToolMidPointHandler += value; }
            remove { OnToolMidPointHandler -= value; }
        }

		#region Constructors
		public ToolMidPoint (Tool tool, Document doc, BFoil foil, string undoText)
            : base (doc,foil, undoText, null, ExclusiveMode.Nestable)
		{
			restrictToWorkingPlane = false;
			parentTool = tool;

            if (OnToolMidPointHandler != null)
                OnToolMidPointHandler(this, new EventHandlerArgs(eEventType.initCursor, null, false, null));
           
            // This check runs after the initCursor event, so an existing CursorMidPoint is kept,
            // and a missing or other cursor is replaced with a rubber-line CursorMidPoint.
            if (cursor == null || cursor is CursorMidPoint==false) 
				cursor = new CursorMidPoint(this, CursorStandard.CursorType.RubberLine);
		}

		#endregion


        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);

            if (OnToolMidPointHandler != null)
                OnToolMidPointHandler(this, new EventHandlerArgs(eEventType.modifyCursorOnReplace, null, false, viewMap));
        }

        public override Tool.Result Finish(bool aborted)
        {
            if (OnToolMidPointHandler != null)
                OnToolMidPointHandler(this, new EventHandlerArgs(eEventType.finished, null, aborted, null));

            return base.Finish(aborted);
        }


        /// <summary>
        /// An exception from a handler or from the base is logged with its stack trace, and the
        /// tool carries on with GoOn.
        /// </summary>
        public override Tool.Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
        {
            try
            {
                if (OnToolMidPointHandler != null)
                    OnToolMidPointHandler(this, new EventHandlerArgs(eEventType.mouseMove, null, false, viewMap));

                Tool.Result result = base.OnMouseMove(sender, e, viewMap);

                if (OnToolMidPointHandler != null)
                    OnToolMidPointHandler(this, new EventHandlerArgs(eEventType.mouseMoved, null, false, viewMap));

                return result;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }

            return Result.GoOn;
        }


        protected override Tool.Result TransferPoint(Vector3 point)
        {
            if (OnToolMidPointHandler != null)
                OnToolMidPointHandler(this, new EventHandlerArgs(eEventType.transferPoint, point, false, null));

            // The base result is not used; only count decides what this method returns.
            base.TransferPoint(point);

            if (count >= 2)
            {
                // The midpoint is computed from startPoint and the clicked point, reported to
                // handlers as finished, and returned as Result.Point.
                currentPoint = startPoint.MidPoint(point);

                if (OnToolMidPointHandler != null)
                    OnToolMidPointHandler(this, new EventHandlerArgs(eEventType.finished, currentPoint, false, null));

                return Result.Point;
            }

            return Result.GoOn;
        }


		#region Properties

		public Tool ParentTool { get { return parentTool; }
		}

		#endregion 

		#region private Members

		private Tool parentTool;

		#endregion 

    }
}
