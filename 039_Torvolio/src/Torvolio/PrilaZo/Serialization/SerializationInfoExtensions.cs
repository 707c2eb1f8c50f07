using System;
using System.Runtime.Serialization;

namespace Torvolio.PrilaZo.Serialization {
	/// <summary>
	/// Provides generic extensions (methods) for the <see cref="SerializationInfo"/> type
	/// </summary>
	public static class SerializationInfoExtensions {
		/// <summary>
		/// Add a strongly typed value for the specified name into the serialization information.
		/// </summary>
		public static void AddValue<T>(this SerializationInfo info, string name, T value) {
			if (info == null)
				throw new ArgumentNullException("info");

			info.AddValue(name, value, typeof(T));
		}

		/// <summary>
		/// Find and return a strongly typed value with the specified name
		/// </summary>
		public static T GetValue<T>(this SerializationInfo info, string name) {
			if (info == null)
				throw new ArgumentNullException("info");

			return (T)info.GetValue(name, typeof(T));
		}

		/// <summary>
		/// Checks the given name for existence.
		/// </summary>
		public static bool Contains(this SerializationInfo info, string name) {
			SerializationInfoEnumerator enumerator = info.GetEnumerator();
			while (enumerator.MoveNext()) {
				if (enumerator.Name == name)
					return true;
			}
			return false;
		}

	}
}
