using Torvolio.CyCore;
using Brivelin.PlugIns.PsiTherm.Elements.Evaluation;

namespace A {
    /// <summary>
    /// Tool of the trial evaluation line command: draws an evaluation line like
    /// <see cref="ToolEvaluationLine"/>.
    /// </summary>
    internal class ToolTrialEvaluationLine : ToolEvaluationLine {
        /// <summary>
        /// Constructor.
        /// </summary>
        public ToolTrialEvaluationLine(Document doc, BFoil foil, string undoText)
            : base(doc, foil, undoText) {
        }
    }
}
