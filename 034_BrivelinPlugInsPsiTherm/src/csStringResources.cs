using A;

namespace Brivelin.PlugIns.PsiTherm
{
    /// <summary>
    /// Fixed texts of the plug-in: resource keys read through ResourceHelper, the log source name,
    /// the file filter of the heat conduction export, and the printout actions the main control
    /// sends with ePsiEventArgsDescription.eClickedPrintOut (the control's own hidden strings).
    /// </summary>
    internal static class csStringResources
    {
        internal const string STR_PSITHERM_NAME = "PsiTherm";

        internal const string STR_PSI_DETAIL_ELEMENT_DOES_NOT_EXISTS = "STR_PSI_DETAIL_ELEMENT_DOES_NOT_EXISTS";

        internal const string STR_PSITHERM_2D_HEATCONDUCTION_COULD_NOT_BE_CREATED = "STR_PSITHERM_2D_HEATCONDUCTION_COULD_NOT_BE_CREATED";

        internal const string STR_PSITHERM_ERROR_REPORT_NOT_POSSIBLE_IF_NOT_ALL_RESULTS_AVAILABLE = "STR_PSITHERM_ERROR_REPORT_NOT_POSSIBLE_IF_NOT_ALL_RESULTS_AVAILABLE";

        internal const string STR_PSITHERM_2D_HEATCONDUCTION_FILE_FILTER = "Text (*.txt)|*.txt|All files (*.*)|*.*";

        internal static readonly string STR_PSITHERM_PRINTOUT = ZT.L(7376);

        internal static readonly string STR_PSITHERM_CREATE_SHORT_PDF_REPORT = ZT.L(8640);

        internal static readonly string STR_PSITHERM_CREATE_EXTENDED_PDF_REPORT = ZT.L(8671);

        internal static readonly string STR_PSITHERM_CREATE_PSI_REPORT = ZT.L(8552);

        internal static readonly string STR_PSITHERM_CREATE_GeM_REPORT = ZT.L(8706);
    }
}
