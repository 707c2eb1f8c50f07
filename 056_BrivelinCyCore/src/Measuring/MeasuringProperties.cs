/*
 * Serializable settings for measuring objects: line appearance, fill appearance and a permanent
 * flag. The copy constructor, which Clone uses, allocates fresh line and fill objects before
 * copying. GetObjectData and the serialization constructor use the same three keys, so those two
 * must change together. For dialogs, it adds a MeasuringPropertyPage bound to this instance. It
 * also reads and writes the same eight line and fill options to a configuration category.
 * BMeasuring keeps a clone of an instance in its property list.
 */
namespace Torvolio.CyCore.Measuring
{
	using System;
	using System.Runtime.Serialization;
	using Torvolio.CyGUI.Drawing;
	using Torvolio.CyGUI.Base;
	using Torvolio.PrilaZo.Configuration;
	using Torvolio.PrilaZo;

	/// <summary>
	/// Class for storing of properties used for measuring objects.
	/// </summary>
	[Serializable]
	public class MeasuringProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// This is a single shared instance whose fields are settable, so changes to it are seen by
		/// every user of Empty.
		/// </summary>
		public static MeasuringProperties Empty = new MeasuringProperties();

		private LineProperties lineProps;
		private FillProperties fillProps;
		private bool permanent;				// Should the marker be permanent?

		public MeasuringProperties() : base(typeof(BMeasuring), 0)
		{
			lineProps = LineProperties.Default;
			// The default fill is solid black, the fill used for the arrowheads BMeasuring draws.
			fillProps = new FillProperties(FillStyle.Solid, System.Drawing.Color.Black);
			permanent = false;
		}

		public MeasuringProperties(MeasuringProperties source) : base(source)
		{
			// Null is rejected before anything is copied.
			if (source == null)
				throw new BaseArgumentNullException(A.PP.L(9267), A.PP.L(17249));

			// These give the instance its own line and fill objects before CopyValuesFrom runs.
			lineProps = new LineProperties();
			fillProps = new FillProperties();
			CopyValuesFrom(source);
		} // MeasuringProperties

		protected MeasuringProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// The keys must match those written in GetObjectData, or deserialization fails.
			lineProps = (LineProperties)info.GetValue(A.PP.L(17069), typeof(LineProperties));
			fillProps = (FillProperties)info.GetValue(A.PP.L(17213), typeof(FillProperties));
			permanent = (bool)info.GetValue(A.PP.L(17230), typeof(bool));
		}


		/// <summary>
		/// Gets or sets line properties.
		/// </summary>
		public LineProperties LineProps
		{
			get { return this.lineProps; }
			set { this.lineProps = value; }
		}

		/// <summary>
		/// Gets or sets fill properties.
		/// </summary>
		public FillProperties FillProps
		{
			get { return this.fillProps; }
			set { this.fillProps = value; }
		}

		/// <summary>
		/// Gets or sets whether the marker is permanent.
		/// </summary>
		public bool Permanent
		{
			get { return this.permanent; }
			set { this.permanent = value; }
		}


		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException(A.PP.L(7726));
			// Copying onto itself returns early; a destination of another type throws, rather than
			// being partly copied.
			if (destination == this)
				return;

			var other = destination as MeasuringProperties;
			if (other == null)
				throw new BaseArgumentException(A.PP.L(16821));

			other.LineProps = this.lineProps;
			other.FillProps = this.fillProps;
			other.Permanent = this.permanent;
		} // CopyValuesTo


		/// <summary>
		/// Method for adding dialog pages.
		/// </summary>
		/// <param name="args">Parameters for dialog pages including the parent page.</param>
		/// <returns>True, if pages could be added.</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// Returns false without raising either event when args is null.
			if (args == null)
				return false;

			var addingArgs = new AddDialogPagesEventArgs(args);
			// The same event args are passed to the adding and added events, which bracket the
			// page insertion.
			FireAddingDialogPages(addingArgs);

			MeasuringPropertyPage q = new MeasuringPropertyPage();
			q.SetDataReference(this);
			q.TreeImage = Torvolio.CyCore.ResourceHelper.LoadBitmap(A.PP.L(16944));
			q.ListImage = Torvolio.CyCore.ResourceHelper.LoadBitmap(A.PP.L(16997));

			// The page is attached under the parent node when one is given, otherwise at the root
			// of the page container.
			if (args.ParentPageNode != null)
			{
				var node = args.ParentPageNode.PageNodes.Add(q);
			}
			else
			{
				var node = args.PageContainer.PageNodes.Add(q);
			}

			FireAddedDialogPages(addingArgs);
			return true;
		}


		/// <summary>
		/// Method for reading properties to default configuration.
		/// </summary>
		/// <param name="eventArgs">Event argument with configuration category to read from.</param>
		/// <returns>True, if properties could be read.</returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Returns true whenever a category exists. An option that is absent leaves its value
			// unchanged, and an option present with a null value resets it to the fallback shown.
			bool success = false;
			CyConfigCategory category = eventArgs.ConfigCategory;

			if (category != null)
			{
				success = true;

				CyConfigOption co = category.Options[A.PP.L(17050)];
				if (co != null)
					lineProps.LineColor = co.Value != null ? (System.Drawing.Color)co.Value : System.Drawing.Color.Black;

				co = category.Options[A.PP.L(17194)];
				if (co != null)
					lineProps.LineStyle = co.Value != null ? (LineStyle)co.Value : LineStyle.Solid;

				co = category.Options[A.PP.L(17088)];
				if (co != null)
					lineProps.PenStyle = co.Value != null ? (PenStyle)co.Value : PenStyle.Single;

				co = category.Options[A.PP.L(17105)];
				// The stored value must be a boxed float, or this cast throws.
				if (co != null)
					lineProps.Width = co.Value != null ? (float)co.Value : 0.25f;

				co = category.Options[A.PP.L(17116)];
				if (co != null)
					fillProps.FillStyle = co.Value != null ? (FillStyle)co.Value : FillStyle.None;

				co = category.Options[A.PP.L(17135)];
				if (co != null)
					fillProps.FillColor = co.Value != null ? (System.Drawing.Color)co.Value : System.Drawing.Color.Black;

				co = category.Options[A.PP.L(17154)];
				if (co != null)
					fillProps.BackColor = co.Value != null ? (System.Drawing.Color)co.Value : System.Drawing.Color.White;

				co = category.Options[A.PP.L(17173)];
				if (co != null)
					fillProps.HatchStyle = co.Value != null ? (System.Drawing.Drawing2D.HatchStyle)co.Value : System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal;
			}

			return success;

		} // ReadDefaults

		/// <summary>
		/// Method for writing distribute properties.
		/// </summary>
		/// <param name="eventArgs">Event argument with category where data will be written to.</param>
		/// <returns>True, if properties could be written.</returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Only options that already hold a non-null value are overwritten; the rest are left
			// as they are.
			bool success = true;
			CyConfigCategory category = eventArgs.ConfigCategory;

			if (category != null)
			{
				CyConfigOption co = category.Options[A.PP.L(17050), true];
				if (co != null)
				{
					if (co.Value != null)
						co.Value = lineProps.LineColor;
				}
				co = category.Options[A.PP.L(17194), true];
				if (co != null)
				{
					if (co.Value != null)
						co.Value = lineProps.LineStyle;
				}
				co = category.Options[A.PP.L(17088), true];
				if (co != null)
				{
					if (co.Value != null)
						co.Value = lineProps.PenStyle;
				}
				co = category.Options[A.PP.L(17105), true];
				if (co != null)
				{
					if (co.Value != null)
						co.Value = lineProps.Width;
				}

				co = category.Options[A.PP.L(17116), true];
				if (co != null)
				{
					if (co.Value != null)
						co.Value = fillProps.FillStyle;
				}
				co = category.Options[A.PP.L(17135), true];
				if (co != null)
				{
					if (co.Value != null)
						co.Value = fillProps.FillColor;
				}
				co = category.Options[A.PP.L(17154), true];
				if (co != null)
				{
					if (co.Value != null)
						co.Value = fillProps.BackColor;
				}
				co = category.Options[A.PP.L(17173), true];
				if (co != null)
				{
					if (co.Value != null)
						co.Value = fillProps.HatchStyle;
				}
				// The result is whether the configuration accepted the persisted changes; a null
				// category returns false.
				success = category.Configuration.PersistChanges();
			}
			else
				success = false;

			return success;
		} // WriteDefaults

		public override object Clone()
		{
			// Copies go through the copy constructor, so Clone gets fresh line and fill objects
			// before values are copied.
			return new MeasuringProperties(this);
		}


		/// <summary>
		/// The base data is written first, then the three keys the serialization constructor reads.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue(A.PP.L(17069), this.lineProps);
			info.AddValue(A.PP.L(17213), this.fillProps);
			info.AddValue(A.PP.L(17230), this.permanent);
		} // GetObjectData


		public override void OnDeserialization(object sender)
		{
			base.OnDeserialization(sender);
		}

	} // MeasuringProperties-class
} // MeasuringProperties-namespace
