using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Text
{
	/// <summary>
	/// The properties of a text object (and of the texts of measures, labels, openings...): the
	/// text, its angle and its font data (<see cref="TextData"/>).
	/// </summary>
	[Serializable]
	public class TextProperties : BaseProperties
	{
		private TextData textData;
		private string text;
		private double angle;
		private TextType textType;

		public TextProperties(Type baseObjectType)
			: this(baseObjectType, 0)
		{
		}

		public TextProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
			this.textData = new TextData();
			this.text = string.Empty;
			this.angle = 0.0;
		}

		/// <summary>
		/// Properties of a text drawn in the plan (2D) or standing in the model (3D).
		/// </summary>
		public TextProperties(Type baseObjectType, TextType textType)
			: this(baseObjectType, 0)
		{
			this.textType = textType;
		}

		public TextProperties(TextProperties source)
			: base(source)
		{
			this.textData = new TextData(source.textData);
			this.text = source.text;
			this.angle = source.angle;
			this.textType = source.textType;
		}

		protected TextProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.textData = (TextData)info.GetValue("TextData", typeof(TextData));
			this.text = info.GetString("Text");
			this.angle = info.GetDouble("Angle");
			this.textType = (TextType)info.GetInt32("TextType");
		}

		/// <summary>
		/// The font, colour, height and alignment of the text.
		/// </summary>
		public TextData TextData
		{
			get { return this.textData; }
			set { this.textData = value ?? new TextData(); }
		}

		public string Text
		{
			get { return this.text; }
			set { this.text = value ?? string.Empty; }
		}

		/// <summary>
		/// The angle of the text's base line (radians).
		/// </summary>
		public double Angle
		{
			get { return this.angle; }
			set { this.angle = value; }
		}

		/// <summary>
		/// Whether the text is drawn in the plan or stands in the model.
		/// </summary>
		public TextType TextType
		{
			get { return this.textType; }
			set { this.textType = value; }
		}

		/// <summary>
		/// The number of lines of the text.
		/// </summary>
		public int LineCount
		{
			get { return this.text.Length == 0 ? 1 : this.text.Split('\n').Length; }
		}

		public Color Color
		{
			get { return this.textData.Color; }
			set { this.textData.Color = value; }
		}

		/// <summary>
		/// A new font made from the text data; the caller disposes it.
		/// </summary>
		public Font Font
		{
			get { return this.textData.CreateFont(); }
		}

		/// <summary>
		/// Makes the font of the text data once, so that a family the system lacks is replaced by
		/// the default family (see TextData.CreateFont) before the text is measured or drawn.
		/// </summary>
		public void CreateFontObject()
		{
			using (Font created = this.textData.CreateFont())
			{
			}
		}

		/// <summary>
		/// Measures the text as DIN measures texts (<see cref="V2D.V2DText.GetTextBoxDIN(Graphics, Font, string, ref double, ref double, ref double, bool)"/>)
		/// on the view's form (or the main window): for a scaled text the box in world units,
		/// otherwise its size on paper in metres (the view's scale makes world units of it). The
		/// values stay as they are when there is nothing to measure on.
		/// </summary>
		public bool UpdateWorldDimensions(IView view, ref double height, ref double width)
		{
			System.Windows.Forms.Form form = view as System.Windows.Forms.Form;
			if (form == null)
			{
				form = Application.MDIForm;
			}
			if (form == null)
			{
				return false;
			}

			using (Graphics graphics = form.CreateGraphics())
			using (Font font = this.textData.CreateFont())
			{
				string output = V2D.V2DText.GetOutputText(this.text, view != null ? view.Document : null, view);
				double boxHeight = 0.0;
				double boxWidth = 0.0;
				double capScale = 1.0;
				if (font == null || !V2D.V2DText.GetTextBoxDIN(graphics, font, output, ref boxHeight, ref boxWidth, ref capScale, false))
				{
					return false;
				}

				// a scaled text takes its height from its world height, keeping the measured proportions
				if (this.textData.Scaled)
				{
					height = capScale * this.textData.WorldHeight;
					width = boxHeight > 0.0 ? height * boxWidth / boxHeight : 0.0;
				}
				else
				{
					height = boxHeight;
					width = boxWidth;
				}
				return true;
			}
		}

		/// <summary>
		/// Reads the default font settings of the text (those of its text data).
		/// </summary>
		public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			return this.textData.ReadDefaults(eventArgs);
		}

		/// <summary>
		/// Writes the font settings of the text as defaults.
		/// </summary>
		public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			return this.textData.WriteDefaults(eventArgs);
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			base.CopyValuesTo(destination);
			TextProperties target = destination as TextProperties;
			if (target != null && target != this)
			{
				target.textData = new TextData(this.textData);
				target.text = this.text;
				target.angle = this.angle;
				target.textType = this.textType;
			}
		}

		public override object Clone()
		{
			return new TextProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("TextData", this.textData);
			info.AddValue("Text", this.text);
			info.AddValue("Angle", this.angle);
			info.AddValue("TextType", (int)this.textType);
		}
	}
}
