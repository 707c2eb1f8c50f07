using System;
using System.Drawing;

using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A button an object shows in a view next to itself (e.g. on its measures) to be changed
	/// directly: where it is, how it looks (a shape or images), what it does and the data the
	/// object gets back in <see cref="IViewMapButtonProvider.ViewMapButtonPressed"/>.
	/// </summary>
	public class ViewMapButton
	{
		private readonly BaseObject owner;
		private readonly Vector3 position;
		private readonly IViewMap viewMap;
		private readonly IGeo2D shape;
		private readonly Image[] images;
		private readonly Guid ownerGuid;
		private readonly ButtonAction action;
		private readonly object data;

		/// <param name="owner">the object the button belongs to</param>
		/// <param name="position">the button's position (world coordinates)</param>
		/// <param name="viewMap">the view showing the button</param>
		/// <param name="shape">the outline the button is hit in (null: the images' area)</param>
		/// <param name="images">the images of the button, normal and selected (null: the shape is drawn)</param>
		/// <param name="ownerGuid">the identity of the owner</param>
		/// <param name="action">what the button does</param>
		/// <param name="data">the owner's data given back when the button is used</param>
		public ViewMapButton(BaseObject owner, Vector3 position, IViewMap viewMap, IGeo2D shape, Image[] images, Guid ownerGuid, ButtonAction action, object data)
		{
			this.owner = owner;
			this.position = position;
			this.viewMap = viewMap;
			this.shape = shape;
			this.images = images;
			this.ownerGuid = ownerGuid;
			this.action = action;
			this.data = data;
		}

		public BaseObject Owner
		{
			get { return this.owner; }
		}

		public Vector3 Position
		{
			get { return this.position; }
		}

		public IViewMap ViewMap
		{
			get { return this.viewMap; }
		}

		public IGeo2D Shape
		{
			get { return this.shape; }
		}

		public Image[] Images
		{
			get { return this.images; }
		}

		public Guid OwnerGuid
		{
			get { return this.ownerGuid; }
		}

		public ButtonAction Action
		{
			get { return this.action; }
		}

		public object Data
		{
			get { return this.data; }
		}

		/// <summary>
		/// The button's position on the screen (where a dialog it opens is shown).
		/// </summary>
		public Point DevicePos
		{
			get
			{
				if (this.viewMap == null || this.position == null)
				{
					return Point.Empty;
				}
				Point point = this.viewMap.WCtoDC(this.position);
				System.Windows.Forms.Control control = this.viewMap as System.Windows.Forms.Control;
				return control != null ? control.PointToScreen(point) : point;
			}
		}
	}
}
