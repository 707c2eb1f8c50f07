using System;
using System.Collections.Generic;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Restrictions for the designer: functions and actions it must not offer and objects it
	/// must not edit. The core sends them to the designer before it starts.
	/// </summary>
	public class ListLabelDesignerWorkspace
	{
		private ListLabel parent;
		private List<string> prohibitedFunctions = new List<string>();
		private List<string> readOnlyObjects = new List<string>();
		private List<LlDesignerAction> prohibitedActions = new List<LlDesignerAction>();

		public ListLabelDesignerWorkspace(ListLabel parent)
		{
			this.parent = parent;
		}

		public List<string> ProhibitedFunctions
		{
			get { return prohibitedFunctions; }
		}

		public List<string> ReadOnlyObjects
		{
			get { return readOnlyObjects; }
		}

		public List<LlDesignerAction> ProhibitedActions
		{
			get { return prohibitedActions; }
		}
	}
}
