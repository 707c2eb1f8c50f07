/*
 * Adds nothing to Tool: its constructor passes the document, foil, undo text, cursor and exclusive
 * mode straight to the base class.
 */
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Cursors;
using System.Resources;

namespace Torvolio.CyCore.Tools
{
	public class ToolReshapeableObject : Tool
	{
        public ToolReshapeableObject(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
		}
    }
}
