using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// The properties of a position text (<see cref="BChildTextPosition"/>): the position name and
	/// number the text shows, and the text properties (font, alignment) it is drawn with. The text
	/// properties are held, not copied, so that the registered defaults and these share them.
	/// </summary>
	[Serializable]
	public class ChildTextPositionProperties : BaseProperties
	{
		private TextProperties textProps;
		private string itemText;
		private int itemNumber;

		public ChildTextPositionProperties(TextProperties textProps)
			: this(0, textProps)
		{
		}

		public ChildTextPositionProperties(int subType, TextProperties textProps)
			: base(typeof(BChildTextPosition), subType)
		{
			this.textProps = textProps ?? new TextProperties(typeof(BChildTextPosition), 1);
			this.itemText = string.Empty;
		}

		/// <summary>
		/// A copy with its own copy of the text properties.
		/// </summary>
		public ChildTextPositionProperties(ChildTextPositionProperties source)
			: base(source)
		{
			this.textProps = new TextProperties(source.textProps);
			this.itemText = source.itemText;
			this.itemNumber = source.itemNumber;
		}

		protected ChildTextPositionProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.textProps = (TextProperties)info.GetValue("TextProps", typeof(TextProperties));
			this.itemText = info.GetString("ItemText");
			this.itemNumber = info.GetInt32("ItemNumber");
		}

		/// <summary>
		/// The font, alignment and angle of the text.
		/// </summary>
		public TextProperties TextProps
		{
			get { return this.textProps; }
		}

		/// <summary>
		/// The position name (e.g. "W" for the walls).
		/// </summary>
		public string ItemText
		{
			get { return this.itemText; }
			set { this.itemText = value ?? string.Empty; }
		}

		/// <summary>
		/// The position number.
		/// </summary>
		public int ItemNumber
		{
			get { return this.itemNumber; }
			set { this.itemNumber = value; }
		}

		/// <summary>
		/// The text shown: the position name and number.
		/// </summary>
		public string PositionText
		{
			get { return this.itemText + " " + this.itemNumber.ToString(); }
		}

		/// <summary>
		/// Copies the values of this class only (not those of the text properties).
		/// </summary>
		public void CopyLocalFieldsTo(ChildTextPositionProperties destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			destination.itemText = this.itemText;
			destination.itemNumber = this.itemNumber;
		}

		/// <summary>
		/// Copies the position name and number and the values of the text properties.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			base.CopyValuesTo(destination);
			ChildTextPositionProperties target = destination as ChildTextPositionProperties;
			if (target != null && target != this)
			{
				this.CopyLocalFieldsTo(target);
				if (target.textProps != this.textProps)
				{
					this.textProps.CopyValuesTo(target.textProps);
				}
			}
		}

		public override object Clone()
		{
			return new ChildTextPositionProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("TextProps", this.textProps);
			info.AddValue("ItemText", this.itemText);
			info.AddValue("ItemNumber", this.itemNumber);
		}
	}
}
