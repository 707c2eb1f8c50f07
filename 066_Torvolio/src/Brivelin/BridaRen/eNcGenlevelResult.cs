using System.Windows.Forms;
using Brivelin;

namespace Brivelin.BridaRen
{
    /// <summary>
    /// Результат работы под диалога.
    /// </summary>
    internal enum eNcGenlevelResult
    {
        /// <summary>Надо прервать.</summary>
        eAbort,
        /// <summary>Можно продолжать.</summary>
        eContinue,
    }
}
