using System;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// The changes of runs of characters of a <see cref="V2DText"/> (superscripts, scaled runs...).
	/// A modification added by <see cref="AddModification(int, V2DTextModificationType, double)"/>
	/// runs from its start to the end of the text.
	/// </summary>
	[Serializable]
	public class V2DTextModifier
	{
		private V2DTextModificationList modifications;

		public V2DTextModifier()
		{
			this.modifications = new V2DTextModificationList();
		}

		public V2DTextModifier(V2DTextModifier source)
		{
			this.modifications = new V2DTextModificationList(source.modifications.Count);
			foreach (V2DTextModification modification in source.modifications)
			{
				this.modifications.Add(new V2DTextModification(modification));
			}
		}

		public V2DTextModificationList Modifications
		{
			get { return this.modifications; }
		}

		public void AddModification(int startIndex, V2DTextModificationType modificationType)
		{
			this.AddModification(startIndex, modificationType, 1.0);
		}

		public void AddModification(int startIndex, V2DTextModificationType modificationType, double scale)
		{
			this.modifications.Add(new V2DTextModification(startIndex, int.MaxValue, modificationType, scale));
		}

		/// <summary>
		/// The modification that applies to the character at the index (the last one added that
		/// covers it); null when none does.
		/// </summary>
		public V2DTextModification GetModificationAt(int index)
		{
			for (int i = this.modifications.Count - 1; i >= 0; i--)
			{
				V2DTextModification modification = this.modifications[i];
				if (index >= modification.StartIndex && index <= modification.EndIndex)
				{
					return modification;
				}
			}
			return null;
		}
	}
}
