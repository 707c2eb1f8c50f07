namespace FenviVan.MelvaTix.IxreTia
{
	using System;
	using System.Collections;

	/// <summary>
	/// Inherited CollectionBase
	/// </summary>
	[Serializable()]
	public class TiePieceCollection : CollectionBase, ICloneable
	{
		/// <summary>
		/// Deep clone of every tie. Each clone still shares its crease and tag with the original.
		/// </summary>
		public object Clone()
		{
			TiePieceCollection c = new TiePieceCollection();
			foreach(TiePiece t in this)
			{
				c.Add(t.Clone() as TiePiece);
			}
			return c;
		}


		/// <summary>
		/// Gibt true zurück, wenn das Objekt einen Index in der Auflistung hat
		/// </summary>
		/// <param name="obj">Zu suchendes Objekt</param>
		/// <returns>true wenn Objekte vorhanden, andern falls false </returns>
		public bool Contains(TiePiece obj)
		{
			// Matches by reference, since TiePiece does not override Equals.
			return List.Contains(obj);
		}

		/// <summary>
		/// Liefert den ersten Index des Objektes
		/// </summary>
		/// <param name="obj">Einzufügendes Objekt</param>
		/// <returns></returns>
		public int Add(TiePiece obj)
		{
			return List.Add(obj);
		}

		/// <summary>
		/// Adds the same instances without cloning them, so both collections share the ties.
		/// </summary>
		public void AddRange(TiePieceCollection col)
		{
			foreach(TiePiece obj in col)
			{
				Add(obj);
			}
		}

		/// <summary>
		/// Gibt den Index eines ELements ab
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		public int IndexOf(TiePiece obj)
		{
			return List.IndexOf(obj);
		}

		/// <summary>
		/// Löscht ein bestimmtes Element aus der Auflistung
		/// </summary>
		/// <param name="obj">Zu löschendes Objekt</param>
		public void Remove(TiePiece obj)
		{
			List.Remove(obj);
		}

		#region Indexer

		public TiePiece this[int i]
		{
			get { return (TiePiece)List[i]; }
			set { List[i] = value; }
		}

		#endregion Indexer
	}
}
