using System;

using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Event that is fired when the current tool requests a new cursor.
	/// </summary>
	public class CursorRequestEventArgs : EventArgs
	{
		#region Variablendeklarationen...
		private Tool m_Tool;
		private Cursor m_Cursor;
		#endregion

		#region Konstruktoren und Destruktoren...
		/// <summary>
		/// The cursor is left unset so that handlers decide it.
		/// </summary>
		public CursorRequestEventArgs(Torvolio.CyCore.Tools.Tool tool)
		{
			m_Tool = tool;
			m_Cursor = null;
		}
		#endregion

		#region Accessoren...
		public Tool Tool {get {return m_Tool;}}

		/// <summary>
		/// Null until a handler assigns one. A null value after raising means no handler supplied a
		/// cursor.
		/// </summary>
		public Cursor Cursor
		{
			get
			{
				return m_Cursor;
			}
			set
			{
				m_Cursor = value;
			}
		}
		#endregion
	} // class CursorRequestEventArgs
} // namespace
