using Torvolio.CyCore;
using Brivelin.PlugIns.PsiTherm.Elements.Evaluation;

namespace A {
    /// <summary>
    /// Tool of the trial evaluation line command: draws an evaluation line like
    /// <see cref="ToolEvaluationLine"/>.
    /// </summary>
    internal class AT : ToolEvaluationLine {
        /// <summary>
        /// Constructor.
        /// </summary>
        public AT(Document doc, BFoil foil, string undoText)
            : base(doc, foil, undoText) {
        }
    }
}
