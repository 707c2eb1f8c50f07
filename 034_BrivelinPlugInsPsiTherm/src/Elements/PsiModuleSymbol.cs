using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// A window module placed in a detail: the symbol of a module file (psisymbole folder) with
    /// its module outline, material areas and boundaries.
    /// </summary>
    [Serializable]
    public class PsiModuleSymbol : BSymbol
    {
        /// <summary>
        /// The boundaries of the module as clipped for the last mesh (not stored).
        /// </summary>
        public List<BoundaryElement> clippedBounds = new List<BoundaryElement>();

        public PsiModuleSymbol(Document doc, V2DObjectList v2DObjects, string fileName)
            : base(doc, v2DObjects, fileName)
        {
        }

        public PsiModuleSymbol(PsiModuleSymbol source) : base(source)
        {
        }

        protected PsiModuleSymbol(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        /// <summary>
        /// The module data carried by the module outline of the symbol; null if it has none.
        /// </summary>
        public PsiModuleProperties PsiModuleProperties
        {
            get
            {
                foreach (V2DObject v2d in v2DObjects)
                {
                    V2DModuleElement module = v2d as V2DModuleElement;
                    if (module != null && module.ModuleProps != null)
                        return module.ModuleProps;
                }
                return null;
            }
        }

        /// <summary>
        /// Name and description of the module, cut to at most maxLength characters.
        /// </summary>
        public string GetDescription(int maxLength)
        {
            PsiModuleProperties props = PsiModuleProperties;
            string text = props != null ? (props.Name + " " + props.Description).Trim() : Path.GetFileNameWithoutExtension(fileName);
            if (text.Length > maxLength)
                text = text.Substring(0, maxLength);
            return text;
        }

        /// <summary>
        /// The folder of the module files of a calculation type.
        /// </summary>
        public static string GetPath(ePsiThermModuleCalcType calcType)
        {
            return Path.Combine(Path.Combine(GlobalConfig.CatalogPath, "psisymbole"), calcType.ToString());
        }

        public override object Clone()
        {
            PsiModuleSymbol symbol = new PsiModuleSymbol(this);
            symbol.objectGuid = Guid.NewGuid();
            return symbol;
        }

        public override object CloneUndo()
        {
            return new PsiModuleSymbol(this);
        }
    }
}
