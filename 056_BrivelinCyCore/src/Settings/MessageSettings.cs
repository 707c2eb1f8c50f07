/*
 * Keeps a show-or-hide flag per message identifier in a nested dictionary that reports true for
 * any identifier never set. ReadDefaults fills it from a semicolon-joined "MessageIds" value plus
 * one boolean per identifier, and WriteDefaults writes both parts back before persisting.
 * CopyValuesTo and the copy constructor replace the target's flags with the source's.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// Which of the program's hints and questions are still shown ("don't show again" turns one off).
	/// </summary>
	public class MessageSettings : CyDialogData, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// The state of each message by its identifier; a message never asked about is shown.
		/// </summary>
		public class StateDictionary
		{
			private readonly Dictionary<string, bool> states = new Dictionary<string, bool>();

			public bool this[string messageId]
			{
				get
				{
					bool show;
					// TryGetValue fails for an unknown id, so the result is true; a stored false
					// gives false. For example, after setting "Hint" to false, "Hint" reads false
					// while "Other" reads true.
					return !this.states.TryGetValue(messageId, out show) || show;
				}
				set { this.states[messageId] = value; }
			}

			public IEnumerable<string> Keys
			{
				get { return this.states.Keys; }
			}

			internal void CopyTo(StateDictionary target)
			{
				// Clearing first leaves the target with exactly the source's entries, so ids known
				// only to the target are dropped.
				target.states.Clear();
				foreach (KeyValuePair<string, bool> pair in this.states)
				{
					target.states[pair.Key] = pair.Value;
				}
			}
		}

		private readonly StateDictionary messageStates = new StateDictionary();

		public MessageSettings() : base()
		{
		}

		public MessageSettings(MessageSettings source) : base(source)
		{
			source.CopyValuesTo(this);
		}

		public StateDictionary MessageStates
		{
			get { return this.messageStates; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			MessageSettings target = destination as MessageSettings;
			if (target == null || target == this)
			{
				return;
			}

			this.messageStates.CopyTo(target.messageStates);
		}

		/// <summary>
		/// Reads the states of the messages written before; false when nothing was written yet.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			string ids = category.GetValue("MessageIds", string.Empty);
			// RemoveEmptyEntries makes a missing list (default string.Empty) read no ids, and
			// "a;;b" reads two; each id falls back to shown when its own value is absent.
			foreach (string id in ids.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
			{
				this.messageStates[id] = category.GetValue(id, true);
			}
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			List<string> ids = new List<string>(this.messageStates.Keys);
			category.SetValue("MessageIds", string.Join(";", ids.ToArray()));
			foreach (string id in ids)
			{
				category.SetValue(id, this.messageStates[id]);
			}
			return category.Configuration.PersistChanges();
		}

		public override object Clone()
		{
			return new MessageSettings(this);
		}
	}
}
