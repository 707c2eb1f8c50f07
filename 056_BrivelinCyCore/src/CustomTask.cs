/*
 * Bundles the display text, click handler and keyboard shortcut of one command. Callers supply all
 * three once in the constructor and can afterwards only read them back.
 */
using System;

using Torvolio.CyGUI;

namespace Torvolio.CyCore
{
	public class CustomTask
	{
		#region Delegatendeklarationen...
		private String m_Text;
		private EventHandler m_EventHandler;
		private System.Windows.Forms.Shortcut m_Shortcut;
		private ButtonDescriptor m_ButtonDescription;
		#endregion
		#region Konstruktoren und Destruktoren...
		public CustomTask(String text, EventHandler onClick, System.Windows.Forms.Shortcut shortcut)
		{
			m_Text = text;
			m_EventHandler = onClick;
			m_Shortcut = shortcut;
			// Stays null, because nothing here assigns a button descriptor.
			m_ButtonDescription = null;
		}
		#endregion
		#region Accessoren...
		public String Text {
			get {
				return m_Text;
			}
		}

		public EventHandler OnClick {
			get {
				return m_EventHandler;
			}
		}
		
		public System.Windows.Forms.Shortcut Shortcut {
			get{
				return m_Shortcut;
			}
		}
		
		public ButtonDescriptor ButtonDescription {
			get {
				return m_ButtonDescription;
			}
		}
		#endregion
	} // class CustomTask
} // namespace
