using System;

using Torvolio.PrilaZo;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction {
	/// <summary>
	/// This class represents a profile.
	/// </summary>
	[Serializable()]
	public class Profile : System.ICloneable, System.Runtime.Serialization.ISerializable, ICopyable<Profile>  {
		string name;
		double width;
		double depth;

		int matIndexInside = 0;
		int matIndexOutside = 0;

		/// <summary>
		/// Creates a new instance of this class.
		/// </summary>
		public Profile() {
			this.name = string.Empty;
			this.width = 0.080;
			this.depth = 0.060;
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="srcProfile">Source Profile.</param>
		public Profile(Profile srcProfile) {
			if (srcProfile == null) {
				throw new BaseArgumentNullException("srcProfile");
			}
			srcProfile.SetValuesAt(this);
		}

		/// <summary>
		/// Constructor used to de-serialize objects.
		/// </summary>
		/// <param name="info">Serialization Info object.</param>
		/// <param name="context">Streaming context.</param>
		protected Profile(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context
		) {
			this.name = info.GetString("name");
			this.width = info.GetDouble("width");
			this.depth = info.GetDouble("depth");
			this.matIndexInside = info.GetInt32("matIndexInside");
			this.matIndexOutside = info.GetInt32("matIndexOutside");
		}

		#region [ICloneable User code]

		/// <summary>
		/// Creates a deep copy of this instance.
		/// </summary>
		/// <returns>A deep copy of this instance.</returns>
		public virtual object Clone() {
			return new Profile(this);
		}
		#endregion

		#region [ISerializable Members]
		/// <summary>
		/// Method used to serialize objects of this class.
		/// </summary>
		/// <param name="info">Serialization Info object.</param>
		/// <param name="context">Streaming context.</param>
		public virtual void GetObjectData(System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context) {
			info.AddValue("name", this.name);
			info.AddValue("width", this.width);
			info.AddValue("depth", this.depth);
			info.AddValue("matIndexInside", this.matIndexInside);
			info.AddValue("matIndexOutside", this.matIndexOutside);
		}
		#endregion

		/// <summary>
		/// The profile's name.
		/// </summary>
		public string Name {
			get {
				return this.name;
			}
			set {
				this.name = value;
			}
		}

		/// <summary>
		/// The profile's width.
		/// </summary>
		public double Width {
			get {
				return this.width;
			}
			set {
				this.width = value;
			}
		}

		/// <summary>
		/// The profile's depth.
		/// </summary>
		public double Depth {
			get {
				return this.depth;
			}
			set {
				this.depth = value;
			}
		}

		/// <summary>
		/// The profile' material index.
		/// </summary>
		/// <remarks>
		/// This property is only a shortcut version for MaterialIndexInside and
		/// MaterialIndexOutside. The property returns -1 when used to get the material index
		/// and both sides of the profile have different materials.
		/// The property set sets MaterialIndexInside and MaterialIndexOutside to the same value.
		/// </remarks>
		public int MaterialIndex {
			get {
				// -1 means the two sides differ; it is not a material index.
				return (this.matIndexInside == this.matIndexOutside ? this.matIndexOutside : -1);
			}
			set {
				this.matIndexInside = value;
				this.matIndexOutside = value;
			}
		}

		/// <summary>
		/// The profiles' material index for material that is introduced in the room the profile belongs to.
		/// </summary>
		public int MaterialIndexInside {
			get {
				return this.matIndexInside;
			}
			set {
				this.matIndexInside = value;
			} 
		}

		/// <summary>
		/// The profiles' material index for material that is introduced outside of the room the profile
		/// belongs to.
		/// </summary>
		public int MaterialIndexOutside {
			get {
				return this.matIndexOutside;
			}
			set {
				this.matIndexOutside = value;
			} 
		}
		#region [ICopyable Members]

		/// <summary>
		/// Makes a deep copy of this instance. The destination will be the value of this instance.
		/// </summary>
		/// <param name="destination">The destination (must not be null).</param>
		public virtual void CopyValuesTo(Profile destination) {
			if (ReferenceEquals(destination, null)) {
				throw new BaseArgumentNullException("destination");
			}
			if (ReferenceEquals(destination, this)) {
				return;
			}
			destination.CopyValuesFrom(this);
		}

		/// <summary>
		/// Makes a deep copy of the source. The destination will be the value of the source instance.
		/// </summary>
		/// <param name="source">The source (must not be null).</param>
		public virtual void CopyValuesFrom(Profile source) {
			if (ReferenceEquals(source, null)) {
				throw new BaseArgumentNullException("source");
			}
			if (ReferenceEquals(source, this)) {
				return;
			}
			source.SetValuesAt(this);
		}
		#endregion

		/// <summary>
		/// Comparison operator to test whether two Profile instances store the same information.
		/// </summary>
		/// <param name="profile1">First profile (left hand side).</param>
		/// <param name="profile2">Second profile (right hand side).</param>
		/// <returns>True, if both instances store the same information, false otherwise.</returns>
		public static bool operator ==(Profile profile1, Profile profile2) { 
			if (ReferenceEquals(profile1, profile2)) {
				return true;
			}

			if (ReferenceEquals(profile1, null) || ReferenceEquals(profile2, null)) {
				return false;
			}

			return profile1.Equals(profile2);
		}

		/// <summary>
		/// Comparison operator to test whether two Profile instances store different information.
		/// </summary>
		/// <param name="profile1">First profile (left hand side).</param>
		/// <param name="profile2">Second profile (right hand side).</param>
		/// <returns>True, if both instances store different information, false otherwise.</returns>
		public static bool operator !=(Profile profile1, Profile profile2) {
			return !(profile1 == profile2);
		}

		/// <summary>
		/// Returns true when this instance and profile have the same information with respect
		/// of a certain precision.
		/// </summary>
		/// <param name="obj">Profile to compare to.</param>
		/// <returns></returns>
		public override bool Equals(object obj) {
			if (obj == this) {
				return true;
			}

			if (obj == null) {
				return false;
			}

			Profile profile = (obj as Profile);
			// Names compare case-insensitively and sizes with tolerance; material indices play no
			// part in equality.
			return (!ReferenceEquals(profile, null) &&
				string.Compare(this.name, profile.name, true) == 0 &&
				CyMath.Util.NearEqual(this.width, profile.width) &&
				CyMath.Util.NearEqual(this.depth, profile.depth));
		}

		public override int GetHashCode() {
			// The name is hashed without regard to case, as Equals compares it; width and depth
			// are compared with a tolerance and so take no part in the hash.
			return (this.name == null ? 0 : StringComparer.CurrentCultureIgnoreCase.GetHashCode(this.name));
		}

		void SetValuesAt(Profile destination) {
			destination.name = this.name;
			destination.width = this.width;
			destination.depth = this.depth;
			destination.matIndexInside = this.matIndexInside;
			destination.matIndexOutside = this.matIndexOutside;
		}
	}
}
