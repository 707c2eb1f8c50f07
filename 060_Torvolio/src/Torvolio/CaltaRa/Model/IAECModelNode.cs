/*
 * Tree node contract: a node exposes its parent and whether it is the root.
 */
using Torvolio.CaltaRa.Elements;

namespace Torvolio.CaltaRa.Model
{
	public interface IAECModelNode
	{
		IAECModelNode Parent { get; }
		bool IsRoot { get; }
	}
}
