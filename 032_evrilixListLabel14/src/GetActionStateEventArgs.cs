using System;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Event args for a designer action's GetActionState event; the handler sets the state the
	/// designer shows the menu item in.
	/// </summary>
	public class GetActionStateEventArgs : System.EventArgs
	{
		private LlActionState _ActionState;

		public GetActionStateEventArgs(LlActionState actionState)
		{
			_ActionState = actionState;
		}

		public LlActionState ActionState
		{
			get { return _ActionState; }
			set { _ActionState = value; }
		}
	}
}
