using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Settings;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// A view point saved in the document (in its internal foil): the camera of a 3D view
	/// (position, target, up, projection, field of view) with its background and raytrace
	/// settings, so the view can be set to it again (<see cref="ViewMap3D.SetViewpoint"/>).
	/// Taken from a view, the view point joins the document once its dialog is confirmed.
	/// </summary>
	[Serializable]
	public class BViewPoint : BaseObject
	{
		/// <summary>
		/// The name of a view point.
		/// </summary>
		[Serializable]
		public class ViewPointProperties : BaseProperties
		{
			public ViewPointProperties()
				: base(typeof(BViewPoint), 0)
			{
			}

			public ViewPointProperties(ViewPointProperties source)
				: base(source)
			{
			}

			protected ViewPointProperties(SerializationInfo info, StreamingContext context)
				: base(info, context)
			{
			}

			public override object Clone()
			{
				return new ViewPointProperties(this);
			}
		}

		/// <summary>
		/// The background of the view at the view point.
		/// </summary>
		[Serializable]
		public class RenderProperties
		{
			public Color4 BackColor = new Color4(1.0, 1.0, 1.0);
			public Color4 HighColor = new Color4(1.0, 1.0, 1.0);
			public Color4 LowColor = new Color4(1.0, 1.0, 1.0);
			public Color4 TopColor = new Color4(1.0, 1.0, 1.0);
			public Color4 BottomColor = new Color4(1.0, 1.0, 1.0);
			public BackgroundMode BackMode = BackgroundMode.SingleColor;

			public RenderProperties()
			{
			}

			public RenderProperties(RenderProperties source)
			{
				this.BackColor = new Color4(source.BackColor);
				this.HighColor = new Color4(source.HighColor);
				this.LowColor = new Color4(source.LowColor);
				this.TopColor = new Color4(source.TopColor);
				this.BottomColor = new Color4(source.BottomColor);
				this.BackMode = source.BackMode;
			}
		}

		private Vector3 position = new Vector3(0.0, -10.0, 1.7);
		private Vector3 target = new Vector3(0.0, 0.0, 1.7);
		private Vector3 up = new Vector3(0.0, 0.0, 1.0);
		private bool ortho;
		private double fieldOfView = 45.0;
		private ViewPointProperties props = new ViewPointProperties();
		private RenderProperties renderProps = new RenderProperties();
		private RaytraceSettings raytraceProps = new RaytraceSettings();

		public BViewPoint(Document doc)
			: base(doc)
		{
			this.props.ObjectName = ResourceHelper.GetString("BViewPoint.Singular");
			InitProperties();
		}

		public BViewPoint(BViewPoint source)
			: base(source)
		{
			this.position = new Vector3(source.position);
			this.target = new Vector3(source.target);
			this.up = new Vector3(source.up);
			this.ortho = source.ortho;
			this.fieldOfView = source.fieldOfView;
			this.props = new ViewPointProperties(source.props);
			this.renderProps = new RenderProperties(source.renderProps);
			this.raytraceProps = new RaytraceSettings(source.raytraceProps);
			InitProperties();
		}

		protected BViewPoint(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.position = (Vector3)info.GetValue("Position", typeof(Vector3));
			this.target = (Vector3)info.GetValue("Target", typeof(Vector3));
			this.up = (Vector3)info.GetValue("Up", typeof(Vector3));
			this.ortho = info.GetBoolean("Ortho");
			this.fieldOfView = info.GetDouble("FieldOfView");
			this.props = (ViewPointProperties)info.GetValue("Props", typeof(ViewPointProperties));
			this.renderProps = (RenderProperties)info.GetValue("RenderProps", typeof(RenderProperties));
			this.raytraceProps = (RaytraceSettings)info.GetValue("RaytraceProps", typeof(RaytraceSettings));
			InitProperties();
		}

		private void InitProperties()
		{
			// the dialog edits the name and the raytrace settings (copies and loaded lists hold them already)
			this.dataObjects.Clear();
			this.dataObjects.Add(this.props);
			this.dataObjects.Add(this.raytraceProps);
		}

		public Vector3 Position { get { return this.position; } set { this.position = value; } }

		public Vector3 Target { get { return this.target; } set { this.target = value; } }

		public Vector3 Up { get { return this.up; } set { this.up = value; } }

		public bool Ortho { get { return this.ortho; } set { this.ortho = value; } }

		public double FieldOfView { get { return this.fieldOfView; } set { this.fieldOfView = value; } }

		/// <summary>
		/// The name of the view point.
		/// </summary>
		public ViewPointProperties Props
		{
			get { return this.props; }
		}

		public RenderProperties RenderProps
		{
			get { return this.renderProps; }
		}

		public RaytraceSettings RaytraceProps
		{
			get { return this.raytraceProps; }
		}

		public override string Name
		{
			get { return this.props.ObjectName; }
			set { this.props.ObjectName = value; }
		}

		/// <summary>
		/// A view point taken from a view and confirmed in its dialog is added to the document's
		/// internal foil.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			if (this.Foil == null && this.objectDocument != null)
			{
				this.objectDocument.InsertInternally(this, Document.UndoMode.CreateItem);
			}
			base.OnAppliedData(eventArgs);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			return nameCase == TypeNameCase.Plural ? ResourceHelper.GetString("BViewPoint.Plural") : ResourceHelper.GetString("BViewPoint.Singular");
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Position", this.position);
			info.AddValue("Target", this.target);
			info.AddValue("Up", this.up);
			info.AddValue("Ortho", this.ortho);
			info.AddValue("FieldOfView", this.fieldOfView);
			info.AddValue("Props", this.props);
			info.AddValue("RenderProps", this.renderProps);
			info.AddValue("RaytraceProps", this.raytraceProps);
		}
	}
}
