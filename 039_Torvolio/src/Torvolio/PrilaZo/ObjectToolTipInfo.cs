using System;
using System.Runtime.Serialization;
using System.Drawing;
namespace Torvolio.PrilaZo {
	/// <summary>
	/// Holds information about tool tips.
	/// </summary>
	[Serializable()]
	public class ObjectToolTipInfo : ISerializable, IDisposable {
		#region Private Members
		/// <summary>
		/// The current info version.
		/// </summary>
		private const int CurrentInfoVersion = 0;
		/// <summary>
		/// Local info version
		/// </summary>
		private int infoVersion = 0;
		/// <summary>
		/// The tooltip title.
		/// </summary>
		private string toolTipTitle;
		/// <summary>
		/// The tooltip text.
		/// </summary>
		private string toolTipText;
		/// <summary>
		/// The tooltip image.
		/// </summary>
		private Image toolTipImage;
		/// <summary>
		/// An optional tag to identify an associated object.
		/// </summary>
		private object toolTipTag;

		/// <summary>
		/// The disposed flag.
		/// </summary>
		private bool disposed;
		#endregion Private Members

		#region Construction, Destruction
		/// <summary>
		/// Initializes an empty instance of the <see cref="ObjectToolTipInfo"/>.
		/// </summary>
		public ObjectToolTipInfo() {
			// A new instance has empty strings and no image, so IsEmpty is true.
			this.infoVersion = 0;
			this.toolTipTitle = string.Empty;
			this.toolTipText = string.Empty;
			this.toolTipImage = null;
			this.toolTipTag = null;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectToolTipInfo"/>.
		/// </summary>
		/// <param name="info">Information for serialization.</param>
		/// <param name="context">Holds contextual information about the serialization context.</param>
		protected ObjectToolTipInfo(SerializationInfo info, StreamingContext context) {
			// The keys must match those written in GetObjectData. Tag is not restored, so a
			// deserialized instance has a null Tag.
			this.infoVersion = info.GetInt32("infoVersion");
			this.toolTipTitle = info.GetString("toolTipTitle");
			this.toolTipText = info.GetString("toolTipText");
			this.toolTipImage = (Image)info.GetValue("toolTipImage", typeof(System.Drawing.Image));
		}


		#endregion Construction, Destruction

		#region Public Properties
		/// <summary>
		/// The tooltip title.
		/// </summary>
		public string ToolTipTitle {
			get { return this.toolTipTitle; }
			set { this.toolTipTitle = value; }
		}

		/// <summary>
		/// The ToolTipText.
		/// </summary>
		public string ToolTipText {
			get { return this.toolTipText; }
			set { this.toolTipText = value; }
		}

		/// <summary>
		/// The ToolTipImage.
		/// </summary>
		public Image ToolTipImage {
			get { return this.toolTipImage; }
			set {
				// The previous image is disposed when replaced. Callers must not keep using an
				// image after assigning a new one here. Reassigning the same instance keeps it
				// undisposed.
				if (this.toolTipImage != null && !object.ReferenceEquals(this.toolTipImage, value)) {
					this.toolTipImage.Dispose();
				}
				this.toolTipImage = value;
			}
		}

		/// <summary>
		/// true if never assigned.
		/// </summary>
		public bool IsEmpty {
			get {
				// Tag is ignored, so an instance that holds only a Tag still counts as empty.
				return string.IsNullOrEmpty(this.toolTipTitle) && string.IsNullOrEmpty(this.toolTipText) && this.toolTipImage == null;
			}
		}

		/// <summary>
		/// An Object to further identify this object.
		/// </summary>
		public object Tag {
			get { return this.toolTipTag; }
			set { this.toolTipTag = value; }
		}
		#endregion Public Properties

		#region Public Methods
		/// <summary>
		/// Should be overridden to dispose unmanaged resources.
		/// </summary>
		/// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
		protected virtual void Dispose(bool disposing) {
			// Repeat calls release nothing more, because the image is disposed only on the first
			// call with disposing true.
			if (!this.disposed) {
				if (disposing) {
					if (this.toolTipImage != null) {
						this.toolTipImage.Dispose();
						this.toolTipImage = null;
					}
				}
			}
			this.disposed = true;
		}

		/// <summary>
		/// Should be overridden to dispose unmanaged resources.
		/// </summary>
		public void Dispose() {
			this.Dispose(true);
		}
		#endregion Public Methods

		/// <summary>
		/// Populates a <see cref="SerializationInfo" /> with the data needed to serialize the target object.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" /> to populate with data.</param>
		/// <param name="context">The destination (see <see cref="StreamingContext" />) for this serialization.</param>
		[System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, Flags = System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
		public virtual void GetObjectData (SerializationInfo info, StreamingContext context) {
			this.infoVersion = 0;
			// The value written is always 0 because of the line above.
			info.AddValue("infoVersion", this.infoVersion);
			info.AddValue("toolTipTitle", this.toolTipTitle);
			info.AddValue("toolTipText", this.toolTipText);
			// Tag is not written, so it does not survive serialization.
			info.AddValue("toolTipImage", this.toolTipImage);
		}
	}

}
