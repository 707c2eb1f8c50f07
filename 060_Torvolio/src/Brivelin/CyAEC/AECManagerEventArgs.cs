/*
 * Event arguments that pair a sender object with an untyped data payload, both still settable
 * after construction, so handlers must cast Data themselves.
 */
using System;

namespace Brivelin.CyAEC
{
	public class AECManagerEventArgs : EventArgs
	{
		private object sender;
		private object data;

		public AECManagerEventArgs(object sender, object data)
		{
			this.sender = sender;
			this.data = data;
		}

		/// <summary>
		/// Stored apart from the handler's own sender parameter and may be null.
		/// </summary>
		public object Sender
		{
			get
			{
				return this.sender;
			}
			set
			{
				this.sender = value;
			}
		}

		public object Data
		{
			get
			{
				return this.data;
			}
			set
			{
				this.data = value;
			}
		}
	}
}
