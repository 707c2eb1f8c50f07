//Torvolio.CyCore Elemente
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Export;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;

//Torvolio.CyUtil Elemente
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Serialization;
using Torvolio.PlugIns.ItemList2D.Resources;

namespace Torvolio.PlugIns.ItemList2D.Export
{
    /// <summary>
    /// Half-Klasse, damit man alle in das Template zu übergebenden Einträge auch mit den Namen angeben kann,
    /// damit man im Template diesen Property-Namen zum suchen von der gegebenen Eigenschaft in der Groupe hat.
    /// Damit ist sie trotz Namensabweichung dynamisch.
    /// </summary>
	public class ItemList2DExportInfo
	{
        /// <summary>
        /// The template looks up Name and Count by property name, so renaming either one breaks
        /// templates that refer to it.
        /// </summary>
        public string Name { get; set; }
        public int Count { get; set; }
	}
}
