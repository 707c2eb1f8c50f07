/*
 * Declares filter kinds valued 1, 2 and 4, so each holds its own bit.
 */
using System.Windows.Forms;

namespace Torvolio.CyCatalog.ProducerCatalog
{
    public enum ProducerFilterType
    {
        TextPhrase = 1,
        LowerPostalCode = 2,
        UpperPostalCode = 4
    }
}
