using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The properties of the north arrow (<see cref="BNorthArrow"/>): where it stands in the plan,
	/// the direction of north (the turn of the arrow from the plan's y axis, radians,
	/// counterclockwise), its size and its scale against its first size.
	/// </summary>
	[Serializable]
	public class NorthArrowProperties : BaseProperties, ICyDialogPageProvider
	{
		/// <summary>
		/// The size of a new north arrow (world units).
		/// </summary>
		public const double DefaultSize = 1.0;

		private Vector2 position;
		private double rotation;
		private Vector2 size;
		private Vector2 scale;

		public NorthArrowProperties()
			: base(typeof(BNorthArrow), 0)
		{
			this.position = new Vector2();
			this.rotation = 0.0;
			this.size = new Vector2(DefaultSize, DefaultSize);
			this.scale = new Vector2(1.0, 1.0);
		}

		/// <summary>
		/// The north arrow's page is added by the terrain plug-in, a subscriber of the pages event.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			return this.FireDialogPages(args);
		}

		public NorthArrowProperties(NorthArrowProperties source)
			: base(source)
		{
			this.position = new Vector2(source.position);
			this.rotation = source.rotation;
			this.size = new Vector2(source.size);
			this.scale = new Vector2(source.scale);
		}

		protected NorthArrowProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.position = (Vector2)info.GetValue("Position", typeof(Vector2));
			this.rotation = info.GetDouble("Rotation");
			this.size = (Vector2)info.GetValue("Size", typeof(Vector2));
			this.scale = (Vector2)info.GetValue("Scale", typeof(Vector2));
		}

		/// <summary>
		/// The middle of the arrow in the plan (its coordinates are changed in place).
		/// </summary>
		public Vector2 Position
		{
			get { return this.position; }
		}

		/// <summary>
		/// The direction of north: the turn of the arrow from the plan's y axis (radians).
		/// </summary>
		public double Rotation
		{
			get { return this.rotation; }
			set { this.rotation = value; }
		}

		/// <summary>
		/// The text of a direction of north (radians) for a selection list: its degrees (0 to 359), with
		/// <paramref name="withCompassPoint"/> followed by the nearest of the eight compass points.
		/// </summary>
		public static string GetFormattedDirection(double direction, bool withCompassPoint)
		{
			double degrees = Util.RadiansToDegrees(direction) % 360.0;
			if (degrees < 0)
			{
				degrees += 360.0;
			}
			string text = string.Format("{0:0.#}°", degrees);
			if (withCompassPoint)
			{
				string[] points = { "N", "NE", "E", "SE", "S", "SW", "W", "NW" };
				text += " " + points[(int)Math.Round(degrees / 45.0) % 8];
			}
			return text;
		}

		/// <summary>
		/// The width and height of the arrow (changed in place).
		/// </summary>
		public Vector2 Size
		{
			get { return this.size; }
		}

		/// <summary>
		/// The size against the first size of the arrow (changed in place).
		/// </summary>
		public Vector2 Scale
		{
			get { return this.scale; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			base.CopyValuesTo(destination);
			NorthArrowProperties target = destination as NorthArrowProperties;
			if (target != null && target != this)
			{
				target.position = new Vector2(this.position);
				target.rotation = this.rotation;
				target.size = new Vector2(this.size);
				target.scale = new Vector2(this.scale);
			}
		}

		public override object Clone()
		{
			return new NorthArrowProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Position", this.position);
			info.AddValue("Rotation", this.rotation);
			info.AddValue("Size", this.size);
			info.AddValue("Scale", this.scale);
		}
	}
}
