using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// The position text of an element (e.g. "W 3" beside a wall): a child text that shows the
	/// position name and number of its parent (<see cref="IAutoPositionTextProvider"/>, else those
	/// of its <see cref="ChildTextPositionProperties"/>) at the point it was placed at. Its
	/// <see cref="DataName"/> tells the kind of position text apart ("PosText 2D" for the plan).
	/// </summary>
	[Serializable]
	public class BChildTextPosition : BChildText
	{
		/// <summary>
		/// The data name of the position texts drawn in the plan.
		/// </summary>
		public const string DataName2D = "PosText 2D";

		private string dataName;
		private TextScope scope;

		/// <param name="doc">The document.</param>
		/// <param name="parentObject">The element the text belongs to.</param>
		/// <param name="view">The view the text is measured for; null for the main window.</param>
		/// <param name="viewSpecific">Whether the text belongs to one view.</param>
		/// <param name="textProps">The font of the text (copied).</param>
		/// <param name="positionProps">The position name and number (copied).</param>
		/// <param name="position">The point the text hangs at.</param>
		public BChildTextPosition(Document doc, BaseObject parentObject, IView view, bool viewSpecific,
			TextProperties textProps, ChildTextPositionProperties positionProps, Vector3 position)
			: base(doc, parentObject, view, textProps, true, typeof(BChildTextPosition), 1)
		{
			this.dataName = DataName2D;
			this.scope = TextScope.AnyElement;
			this.objectViewSpecific = viewSpecific;
			this.ChildTextProps.AutoPlace = false;
			ChildTextPositionProperties props = positionProps != null ?
				new ChildTextPositionProperties(positionProps) : new ChildTextPositionProperties(this.TextProps);
			this.objectProps.Add(props);
			if (position != null)
			{
				this.transformation.MoveTo(position);
			}
			this.RebuildText();
		}

		public BChildTextPosition(BChildTextPosition source)
			: base(source)
		{
			this.dataName = source.dataName;
			this.scope = source.scope;
		}

		protected BChildTextPosition(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.dataName = info.GetString("DataName");
			this.scope = (TextScope)info.GetInt32("Scope");
		}

		#region properties

		/// <summary>
		/// The kind of position text ("PosText 2D" for the plan).
		/// </summary>
		public string DataName
		{
			get { return this.dataName; }
			set { this.dataName = value; }
		}

		/// <summary>
		/// Which objects the text is made for.
		/// </summary>
		public TextScope Scope
		{
			get { return this.scope; }
			set { this.scope = value; }
		}

		/// <summary>
		/// The position name and number of the text.
		/// </summary>
		public ChildTextPositionProperties TextLabelProps
		{
			get { return this.objectProps.GetTypedObject(typeof(ChildTextPositionProperties)) as ChildTextPositionProperties; }
		}

		#endregion

		/// <summary>
		/// The text is the position name and number, taken from the parent when it gives them.
		/// The place stays where the text was put.
		/// </summary>
		public override void RebuildText()
		{
			ChildTextPositionProperties labelProps = this.TextLabelProps;
			TextProperties props = this.TextProps;
			if (labelProps == null || props == null)
			{
				return;
			}

			IAutoPositionTextProvider provider = this.Parent as IAutoPositionTextProvider;
			if (provider != null && this.AutoText)
			{
				labelProps.ItemText = provider.PosName;
				labelProps.ItemNumber = provider.PosNumber;
			}
			props.Text = labelProps.PositionText;
		}

		/// <summary>
		/// Changed properties change the text as well.
		/// </summary>
		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			this.RebuildText();
			base.UpdateModified(eventArgs);
		}

		#region cloning / serialization

		public override object Clone()
		{
			BChildTextPosition obj = new BChildTextPosition(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BChildTextPosition(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("DataName", this.dataName);
			info.AddValue("Scope", (int)this.scope);
		}

		#endregion
	}
}
