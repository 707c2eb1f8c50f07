/*
 * Collects the tag parts attached to an imported object and lets callers pick out its texture
 * mappings by position among the mappings alone.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements;
using Torvolio.PrilaZo;
using DoorDialogs;

namespace AcpImport.Elements
{
	internal class ObjectTag : List<ITagPart>
	{
		public ObjectTag(ITagPart info)
			: base(1)
		{
			this.Add(info);
		}

		public ObjectTag(int capacity)
			: base(capacity)
		{
		}

		public TextureMapping GetTexProps()
		{
			foreach (ITagPart info in this)
			{
				TextureMapping tp = info as TextureMapping;
				if (tp != null)
				{
					return tp;
				}
			}
			return null;
		}

		/// <summary>
		/// Counts only TextureMapping entries: for parts [A, T0, B, T1], index 1 returns T1, and a
		/// negative or too large index returns null.
		/// </summary>
		public TextureMapping GetTexProps(int index)
		{
			int i = 0;

			foreach (ITagPart info in this)
			{
				TextureMapping tp = info as TextureMapping;
				if (tp != null)
				{
					if (i == index)
					{
						return tp;
					}
					i++;
				}
			}
			return null;
		}
	}

	internal abstract class ITagPart : ICloneable
	{
		public ITagPart()
		{
		}

		public ITagPart(ITagPart source)
		{
			this.propsIndex = source.propsIndex;
		}

		public int PropsIndex
		{
			get
			{
				return this.propsIndex;
			}
			set
			{
				this.propsIndex = value;
			}
		}

		public abstract object Clone();
		public abstract void Evaluate(ImportContext importData, AECProperties aecProps);
		/// <summary>
		/// Stays -1 until PropsIndex is set and is copied by the copy constructor.
		/// </summary>
		protected int propsIndex = -1;
	}
}
