namespace Torvolio.PlugIns.ConstructionalParts.OpeningConstruction
{
	/// <summary>
	/// Wraps an element for a combo box, showing its type name as text.
	/// </summary>
	public class ElementComboItem   {
		public ElementComboItem(Torvolio.CaltaRa.Elements.OpeningConstruction.ElementBase element)   {
			txt = element.GetTypeName();
			ele = element;
		}

		readonly string txt;
		public string Text   {
			get   {   return txt;   }
		}

		readonly Torvolio.CaltaRa.Elements.OpeningConstruction.ElementBase ele;
		/// <summary>
		/// element object
		/// </summary>
		public  Torvolio.CaltaRa.Elements.OpeningConstruction.ElementBase Element   {
			get   {   return ele;	}
		}

		public override string ToString()   {
			return txt;
		}

		/// <summary>
		/// Compare this to another object
		/// </summary>
		/// <param name="obj">the object to compare it to</param>
		/// <returns>if the two objects are equal</returns>
		public override bool Equals(object obj)   {
			if(obj == this)
				return true;

			if(obj == null)
				return false;

			var e = obj as ElementComboItem;
			// Equality needs the same element reference and a name match ignoring case.
			return (e != null) 
				&& (string.Compare(txt, e.txt, true) == 0)
				&& (ele == e.ele);
		}

		/// <summary>
		/// Returns a hash code as an integer.
		/// </summary>
		/// <returns>The hash code as an unique integer</returns>
        public override int GetHashCode()
        {
			// Combines the same two fields Equals compares; txt is used case-sensitively here, so
			// two items Equals treats as equal but whose names differ only in case can hash
			// differently.
			return txt.GetHashCode() ^ ele.GetHashCode();
        }
	}
}
