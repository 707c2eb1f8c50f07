using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Graphics2D
{
	/// <summary>
	/// The properties of a 2D image (<see cref="BaseImage"/>): a filled shape whose fill holds the
	/// picture (FillProps.Image) and whose outline frames it.
	/// </summary>
	[Serializable]
	public class Image2DProperties : Filled2DProperties
	{
		private bool keepAspectRatio = true;
		private bool keepWidth = true;

		public Image2DProperties(Type baseObjectType, int subType, Filled2DType filled2DType)
			: base(baseObjectType, subType, filled2DType)
		{
		}

		public Image2DProperties(Image2DProperties source)
			: base(source)
		{
			this.keepAspectRatio = source.keepAspectRatio;
			this.keepWidth = source.keepWidth;
		}

		protected Image2DProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.keepAspectRatio = info.GetBoolean("KeepAspectRatio");
			this.keepWidth = info.GetBoolean("KeepWidth");
		}

		/// <summary>
		/// Whether a new width or height keeps the picture's aspect ratio.
		/// </summary>
		public bool KeepAspectRatio
		{
			get { return this.keepAspectRatio; }
			set { this.keepAspectRatio = value; }
		}

		/// <summary>
		/// With the aspect ratio kept: whether the width stays and the height follows (else the
		/// height stays and the width follows).
		/// </summary>
		public bool KeepWidth
		{
			get { return this.keepWidth; }
			set { this.keepWidth = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			Image2DProperties target = destination as Image2DProperties;
			if (target != null && target != this)
			{
				target.keepAspectRatio = this.keepAspectRatio;
				target.keepWidth = this.keepWidth;
			}
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("KeepAspectRatio", this.keepAspectRatio);
			info.AddValue("KeepWidth", this.keepWidth);
		}

		public override object Clone()
		{
			return new Image2DProperties(this);
		}
	}
}
