using System.Windows.Forms;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.Tools.AdditionalParameter;
using System.Resources;
using Brivelin.CyCore.Constraints;

namespace Brivelin.CyCore.Tools
{
	public class ToolReshapeableObject : Tool
	{
        /// <summary>
        /// Adds nothing beyond the base Tool constructor.
        /// </summary>
        public ToolReshapeableObject(Document doc, BFoil foil, string undoText, Brivelin.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
		}
    }
}
