using System.Collections;
using Torvolio.PrilaZo.Windows.Forms;

namespace Torvolio.PrilaZo.IO
{
	/// <summary>
	/// Implements an options management that holds properties by key.
	/// </summary>
	public abstract class IOOptions : PropertyContainer
	{
		private readonly Hashtable m_Options;

        /// <summary>
		/// This one allows you to directly set their keys.
		/// </summary>
		/// <param name="key">The key to be set.</param>
		/// <returns>The specified key's value, otherwise null.</returns>
		public object this[string key]
		{
			get
			{
				return m_Options[key];
			}
			set
			{
				m_Options[key] = value;
			}
		}

        /// <summary>
		/// Creates an instance of this class.
		/// </summary>
		public IOOptions()
		{
			m_Options = new Hashtable();
		}

        /// <summary>
		/// See <see cref="Torvolio.CyUtil.Windows.Forms.PropertyContainer"/>.
		/// </summary>
		/// <param name="e">The event.</param>
		public override void OnGetValue(PropertyDefinitionEventArgs e)
		{
			e.Value = this.m_Options[e.Property.Key];
			base.OnGetValue(e);
		}

		/// <summary>
		/// See <see cref="Torvolio.CyUtil.Windows.Forms.PropertyContainer"/>.
		/// </summary>
		/// <param name="e">The event.</param>
		public override void OnSetValue(PropertyDefinitionEventArgs e)
		{
			this.m_Options[e.Property.Key] = e.Value;
			base.OnSetValue(e);
		}
	}
}
