using System.ComponentModel;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Tells what happened to a base object (<see cref="Description"/>) with the data of the change
	/// (<see cref="Data"/>: a translation, the resize data, the document...). A handler may cancel it.
	/// </summary>
	public class BaseObjectEventArgs : CancelEventArgs
	{
		private readonly BaseObject sender;
		private readonly BaseObjectEventDescription description;
		private readonly object data;
		private bool reactive;
		private object tag;

		public BaseObjectEventArgs(BaseObject sender, BaseObjectEventDescription description)
			: this(sender, description, null)
		{
		}

		public BaseObjectEventArgs(BaseObject sender, BaseObjectEventDescription description, object data)
			: this(sender, description, data, false)
		{
		}

		public BaseObjectEventArgs(BaseObject sender, BaseObjectEventDescription description, object data, bool reactive)
		{
			this.sender = sender;
			this.description = description;
			this.data = data;
			this.reactive = reactive;
		}

		/// <summary>
		/// The object the event is about.
		/// </summary>
		public BaseObject Sender
		{
			get { return this.sender; }
		}

		public BaseObject BaseObject
		{
			get { return this.sender; }
		}

		public BaseObjectEventDescription Description
		{
			get { return this.description; }
		}

		public object Data
		{
			get { return this.data; }
		}

		/// <summary>
		/// The document the change happened in: the data when it is one, else the sender's.
		/// </summary>
		public Document Document
		{
			get
			{
				Document document = this.data as Document;
				if (document == null && this.sender != null)
				{
					document = this.sender.Document;
				}
				return document;
			}
		}

		/// <summary>
		/// True when the change is a reaction to another change (no new undo entry is wanted).
		/// </summary>
		public bool Reactive
		{
			get { return this.reactive; }
			set { this.reactive = value; }
		}

		public object Tag
		{
			get { return this.tag; }
			set { this.tag = value; }
		}
	}
}
