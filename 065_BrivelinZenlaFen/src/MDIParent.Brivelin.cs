using Brivelin.CyCatalog;
using Infragistics.Win;
using Infragistics.Win.Misc;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
namespace Brivelin.ZenlaFen
{
    /// <summary>
    /// Essentially this is the main form in the application in which other
    /// Windows can be opened.
    /// </summary>
    public partial class MDIParent : System.Windows.Forms.Form, Brivelin.CyCore.IMDIParent
    {
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MDIParent));
            Infragistics.Win.UltraWinToolbars.OptionSet optionSet1 = new Infragistics.Win.UltraWinToolbars.OptionSet(A.TX.L(5521));
            Infragistics.Win.UltraWinToolbars.OptionSet optionSet2 = new Infragistics.Win.UltraWinToolbars.OptionSet(A.TX.L(5713));
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar(A.TX.L(13297));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool1 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7577));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(9578));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool3 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(9595));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool4 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7666));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool5 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(11343));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool6 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7683));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool7 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7813));
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar2 = new Infragistics.Win.UltraWinToolbars.UltraToolbar(A.TX.L(8039));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(5982));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(5973));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9721));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9837));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool5 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9750));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool6 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9714));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool7 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9730));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool8 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9761));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool9 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9785));
            Infragistics.Win.UltraWinToolbars.PopupControlContainerTool popupControlContainerTool1 = new Infragistics.Win.UltraWinToolbars.PopupControlContainerTool(A.TX.L(6212));
            Infragistics.Win.UltraWinToolbars.PopupControlContainerTool popupControlContainerTool2 = new Infragistics.Win.UltraWinToolbars.PopupControlContainerTool(A.TX.L(6221));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool10 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9663));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool11 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9798));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool12 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9852));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool13 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9867));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool14 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10533));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool1 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5888), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool2 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5897), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool3 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5906), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool4 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5933), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool5 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10886), "");
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar3 = new Infragistics.Win.UltraWinToolbars.UltraToolbar(A.TX.L(9140));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool8 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(6230));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool6 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9811), "");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool9 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(9824));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool7 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9882), "");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool10 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(10602));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool11 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(8727));
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar4 = new Infragistics.Win.UltraWinToolbars.UltraToolbar(A.TX.L(9184));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool8 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(7385), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool9 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9977), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool10 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11719), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool11 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9996), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool12 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10015), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool13 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10034), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool14 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10053), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool15 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10072), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool16 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(7385), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool17 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10091), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool18 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10110), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool19 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9524), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool20 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11010), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool21 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10948), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool22 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11041), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool23 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11072), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool24 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11103), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool25 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11134), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool26 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10648), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool27 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10671), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool28 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10694), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool29 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10717), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool30 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10740), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool31 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10763), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool32 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10786), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool33 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10809), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool34 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10832), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool35 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10458), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool36 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10483), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool37 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10408), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool38 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11752), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool39 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11785), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool40 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11931), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool41 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10185), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool42 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11557), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool43 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11600), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool44 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11643), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool45 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12001), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool46 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12042), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool47 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12083), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool48 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12124), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool49 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12169), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool50 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12214), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool51 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12265), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool52 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9680), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool53 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10917), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool54 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10979), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool55 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6639), "");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool15 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6666));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool56 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6703), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool57 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6752), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool58 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6995), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool59 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6811), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool60 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6903), "");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool16 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7036));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool17 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6852));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool18 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6944));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool19 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7370));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool20 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7355));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool21 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7289));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool22 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7087));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool23 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7124));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool24 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7161));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool25 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7196));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool26 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7235));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool27 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7260));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool61 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11851), "");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool28 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7322));
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar5 = new Infragistics.Win.UltraWinToolbars.UltraToolbar(A.TX.L(8056));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool29 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9939));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool30 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9958));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool62 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11227), "");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool31 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11385));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool63 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5954), "");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool32 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11686));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool33 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11884));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool34 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11471));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool35 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10579));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool36 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11314));
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar6 = new Infragistics.Win.UltraWinToolbars.UltraToolbar(A.TX.L(12537));
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar7 = new Infragistics.Win.UltraWinToolbars.UltraToolbar(A.TX.L(8069));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool12 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(5521));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool64 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5684), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool65 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5665), "");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool13 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(5713));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool37 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11196));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool38 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11285));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool39 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10508));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool40 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9697));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool41 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11165));
            Infragistics.Win.UltraWinToolbars.ComboBoxTool comboBoxTool1 = new Infragistics.Win.UltraWinToolbars.ComboBoxTool(A.TX.L(11256));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool42 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10296));
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar8 = new Infragistics.Win.UltraWinToolbars.UltraToolbar(A.TX.L(9191));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool14 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(9216));
            Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbar9 = new Infragistics.Win.UltraWinToolbars.UltraToolbar(A.TX.L(13320));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool15 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7577));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool43 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(5982));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool44 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(5973));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool45 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9739));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool46 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9721));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool47 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9772));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool48 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9837));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool16 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7594));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool49 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(5989));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool50 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10148));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool51 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9750));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool52 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10358));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool53 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6008));
            Infragistics.Win.UltraWinToolbars.ListTool listTool1 = new Infragistics.Win.UltraWinToolbars.ListTool(A.TX.L(6036));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool54 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(5982));
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool55 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(5973));
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool56 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9721));
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool57 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9714));
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool58 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9750));
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool59 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9730));
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool60 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9761));
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool17 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(9578));
            Infragistics.Win.UltraWinToolbars.PopupControlContainerTool popupControlContainerTool3 = new Infragistics.Win.UltraWinToolbars.PopupControlContainerTool(A.TX.L(6212));
            Infragistics.Win.UltraWinToolbars.PopupControlContainerTool popupControlContainerTool4 = new Infragistics.Win.UltraWinToolbars.PopupControlContainerTool(A.TX.L(6221));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool61 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9714));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool62 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9730));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool63 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9761));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool64 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9785));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool65 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9785));
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool66 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9739));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool67 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9772));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool68 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9837));
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ListTool listTool2 = new Infragistics.Win.UltraWinToolbars.ListTool(A.TX.L(6036));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool69 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6008));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool18 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(9595));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool66 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6017), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool67 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9629), "");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool19 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(9612));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool70 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10533));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool68 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6017), "");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool20 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(6230));
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool69 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9811), "");
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool70 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9882), "");
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool71 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11931), "");
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool72 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10185), "");
            Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool21 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(9824));
            Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool73 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9920), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool74 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11364), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool75 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10129), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool76 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10556), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool77 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10433), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool78 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10625), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool79 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9920), "");
            Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool80 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11364), "");
            Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool81 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10129), "");
            Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool82 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10556), "");
            Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool83 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10433), "");
            Infragistics.Win.Appearance appearance20 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool22 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(10602));
            Infragistics.Win.Appearance appearance21 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool84 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11966), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool85 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11818), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool86 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10222), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool87 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10259), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool88 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11966), "");
            Infragistics.Win.Appearance appearance22 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool89 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11818), "");
            Infragistics.Win.Appearance appearance23 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool90 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10222), "");
            Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool91 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10259), "");
            Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool92 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9977), "");
            Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool93 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9996), "");
            Infragistics.Win.Appearance appearance27 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool94 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10015), "");
            Infragistics.Win.Appearance appearance28 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool95 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10034), "");
            Infragistics.Win.Appearance appearance29 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool96 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10053), "");
            Infragistics.Win.Appearance appearance30 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool97 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10072), "");
            Infragistics.Win.Appearance appearance31 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool98 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10091), "");
            Infragistics.Win.Appearance appearance32 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool99 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10110), "");
            Infragistics.Win.Appearance appearance33 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool100 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11557), "");
            Infragistics.Win.Appearance appearance34 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool101 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12001), "");
            Infragistics.Win.Appearance appearance35 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool102 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10948), "");
            Infragistics.Win.Appearance appearance36 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool103 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11010), "");
            Infragistics.Win.Appearance appearance37 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool104 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11041), "");
            Infragistics.Win.Appearance appearance38 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool105 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11072), "");
            Infragistics.Win.Appearance appearance39 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool106 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11103), "");
            Infragistics.Win.Appearance appearance40 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool107 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11134), "");
            Infragistics.Win.Appearance appearance41 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool108 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11719), "");
            Infragistics.Win.Appearance appearance42 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool109 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11752), "");
            Infragistics.Win.Appearance appearance43 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool110 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11785), "");
            Infragistics.Win.Appearance appearance44 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool111 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(7385), "");
            Infragistics.Win.Appearance appearance45 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool112 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9680), "");
            Infragistics.Win.Appearance appearance46 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool113 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12124), "");
            Infragistics.Win.Appearance appearance47 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool114 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12169), "");
            Infragistics.Win.Appearance appearance48 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool71 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9663));
            Infragistics.Win.Appearance appearance49 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool72 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9798));
            Infragistics.Win.Appearance appearance50 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool73 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9852));
            Infragistics.Win.Appearance appearance51 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool74 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9867));
            Infragistics.Win.Appearance appearance52 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool75 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10533));
            Infragistics.Win.Appearance appearance53 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool23 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(9612));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool76 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9663));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool77 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9798));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool78 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9852));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool79 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9867));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool80 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9939));
            Infragistics.Win.Appearance appearance54 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool81 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9958));
            Infragistics.Win.Appearance appearance55 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool24 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(11343));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool82 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9939));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool83 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9958));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool115 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11227), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool116 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5954), "");
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool84 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11686));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool85 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11884));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool86 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11471));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool87 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11428));
            Infragistics.Win.UltraWinToolbars.MdiWindowListTool mdiWindowListTool1 = new Infragistics.Win.UltraWinToolbars.MdiWindowListTool(A.TX.L(9497));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool25 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7813));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool26 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(6152));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool88 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6076));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool89 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6099));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool90 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6118));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool91 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6135));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool117 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5954), "");
            Infragistics.Win.Appearance appearance56 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool92 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11686));
            Infragistics.Win.Appearance appearance57 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool93 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11884));
            Infragistics.Win.Appearance appearance58 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool94 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11471));
            Infragistics.Win.Appearance appearance59 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool95 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11428));
            Infragistics.Win.UltraWinToolbars.MdiWindowListTool mdiWindowListTool2 = new Infragistics.Win.UltraWinToolbars.MdiWindowListTool(A.TX.L(9497));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool27 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7666));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool96 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6053));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool97 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10383));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool98 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9901));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool28 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(4332));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool99 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10855));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool100 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6173));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool29 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(13347));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool101 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9901));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool102 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6053));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool103 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6076));
            Infragistics.Win.Appearance appearance60 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool104 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6099));
            Infragistics.Win.Appearance appearance61 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool105 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6118));
            Infragistics.Win.Appearance appearance62 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool106 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6135));
            Infragistics.Win.UltraWinToolbars.PopupControlContainerTool popupControlContainerTool5 = new Infragistics.Win.UltraWinToolbars.PopupControlContainerTool(A.TX.L(6212));
            Infragistics.Win.Appearance appearance63 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupControlContainerTool popupControlContainerTool6 = new Infragistics.Win.UltraWinToolbars.PopupControlContainerTool(A.TX.L(6221));
            Infragistics.Win.Appearance appearance64 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool118 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5544), A.TX.L(5521));
            Infragistics.Win.Appearance appearance65 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool119 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5619), A.TX.L(5521));
            Infragistics.Win.Appearance appearance66 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool120 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5636), A.TX.L(5521));
            Infragistics.Win.Appearance appearance67 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool121 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5665), "");
            Infragistics.Win.Appearance appearance68 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool122 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5786), A.TX.L(5713));
            Infragistics.Win.Appearance appearance69 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool123 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5801), A.TX.L(5713));
            Infragistics.Win.Appearance appearance70 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool124 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5824), A.TX.L(5713));
            Infragistics.Win.Appearance appearance71 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool125 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5851), A.TX.L(5713));
            Infragistics.Win.Appearance appearance72 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool126 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5742), A.TX.L(5713));
            Infragistics.Win.Appearance appearance73 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool127 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5761), A.TX.L(5713));
            Infragistics.Win.Appearance appearance74 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool107 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(13374));
            Infragistics.Win.Appearance appearance75 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool108 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(13397));
            Infragistics.Win.Appearance appearance76 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool30 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(5521));
            Infragistics.Win.Appearance appearance77 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool128 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5619), A.TX.L(5521));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool129 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5544), A.TX.L(5521));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool130 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5636), A.TX.L(5521));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool131 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5561), A.TX.L(5521));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool132 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5586), A.TX.L(5521));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool31 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(5713));
            Infragistics.Win.Appearance appearance78 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool133 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5742), A.TX.L(5713));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool134 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5761), A.TX.L(5713));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool135 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5786), A.TX.L(5713));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool136 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5801), A.TX.L(5713));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool137 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5824), A.TX.L(5713));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool138 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5851), A.TX.L(5713));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool109 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10383));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool110 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(9697));
            Infragistics.Win.Appearance appearance79 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool111 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10579));
            Infragistics.Win.Appearance appearance80 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool139 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9524), "");
            Infragistics.Win.Appearance appearance81 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool140 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12042), "");
            Infragistics.Win.Appearance appearance82 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool141 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11227), "");
            Infragistics.Win.Appearance appearance83 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool142 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10917), "");
            Infragistics.Win.Appearance appearance84 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool143 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10979), "");
            Infragistics.Win.Appearance appearance85 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool144 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6639), "");
            Infragistics.Win.Appearance appearance86 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ComboBoxTool comboBoxTool2 = new Infragistics.Win.UltraWinToolbars.ComboBoxTool(A.TX.L(11256));
            Infragistics.Win.ValueList valueList1 = new Infragistics.Win.ValueList(0);
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool112 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10296));
            Infragistics.Win.Appearance appearance87 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool145 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6811), "");
            Infragistics.Win.Appearance appearance88 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool146 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6903), "");
            Infragistics.Win.Appearance appearance89 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool147 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6995), "");
            Infragistics.Win.Appearance appearance90 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool113 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11385));
            Infragistics.Win.Appearance appearance91 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool148 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5684), "");
            Infragistics.Win.Appearance appearance92 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool114 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6852));
            Infragistics.Win.Appearance appearance93 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool115 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6944));
            Infragistics.Win.Appearance appearance94 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool116 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7036));
            Infragistics.Win.Appearance appearance95 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool117 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6666));
            Infragistics.Win.Appearance appearance96 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool149 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11600), "");
            Infragistics.Win.Appearance appearance97 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool150 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12083), "");
            Infragistics.Win.Appearance appearance98 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool151 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10625), "");
            Infragistics.Win.Appearance appearance99 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool152 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10740), "");
            Infragistics.Win.Appearance appearance100 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool153 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10717), "");
            Infragistics.Win.Appearance appearance101 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool154 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10763), "");
            Infragistics.Win.Appearance appearance102 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool155 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11643), "");
            Infragistics.Win.Appearance appearance103 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool156 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10648), "");
            Infragistics.Win.Appearance appearance104 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool157 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10671), "");
            Infragistics.Win.Appearance appearance105 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool158 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10694), "");
            Infragistics.Win.Appearance appearance106 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool159 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10786), "");
            Infragistics.Win.Appearance appearance107 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool160 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10809), "");
            Infragistics.Win.Appearance appearance108 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool161 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10832), "");
            Infragistics.Win.Appearance appearance109 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool162 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10483), "");
            Infragistics.Win.Appearance appearance110 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool163 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10408), "");
            Infragistics.Win.Appearance appearance111 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool164 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10458), "");
            Infragistics.Win.Appearance appearance112 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool32 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7683));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool33 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7704));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool34 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7766));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool35 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7747));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool36 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7783));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool37 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7806));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool38 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7704));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool39 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7719));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool40 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7730));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool41 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(13416));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool42 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7766));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool43 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7719));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool44 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7730));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool45 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7747));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool46 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7806));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool118 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11196));
            Infragistics.Win.Appearance appearance113 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool119 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11285));
            Infragistics.Win.Appearance appearance114 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool120 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10508));
            Infragistics.Win.Appearance appearance115 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool121 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10148));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool122 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7087));
            Infragistics.Win.Appearance appearance116 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool123 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7124));
            Infragistics.Win.Appearance appearance117 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool124 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7161));
            Infragistics.Win.Appearance appearance118 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool125 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7196));
            Infragistics.Win.Appearance appearance119 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool126 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7235));
            Infragistics.Win.Appearance appearance120 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool127 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7260));
            Infragistics.Win.Appearance appearance121 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool128 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(5989));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool129 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11314));
            Infragistics.Win.Appearance appearance122 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool47 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(9216));
            Infragistics.Win.Appearance appearance123 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool130 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7289));
            Infragistics.Win.Appearance appearance124 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool48 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(6152));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool49 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7594));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool50 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(4332));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool165 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9629), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool166 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11514), "");
            Infragistics.Win.Appearance appearance125 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool167 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12214), "");
            Infragistics.Win.Appearance appearance126 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool168 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(12265), "");
            Infragistics.Win.Appearance appearance127 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool169 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5888), "");
            Infragistics.Win.Appearance appearance128 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool170 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5897), "");
            Infragistics.Win.Appearance appearance129 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool171 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9646), "");
            Infragistics.Win.Appearance appearance130 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool172 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9551), "");
            Infragistics.Win.Appearance appearance131 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool51 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(8727));
            Infragistics.Win.Appearance appearance132 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool173 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9646), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool174 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9551), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool175 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(11851), "");
            Infragistics.Win.Appearance appearance133 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool176 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5561), A.TX.L(5521));
            Infragistics.Win.Appearance appearance134 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool177 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5586), A.TX.L(5521));
            Infragistics.Win.Appearance appearance135 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool178 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6703), "");
            Infragistics.Win.Appearance appearance136 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool179 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(6752), "");
            Infragistics.Win.Appearance appearance137 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool52 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(7783));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool131 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10358));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool180 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5906), "");
            Infragistics.Win.Appearance appearance138 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool181 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5933), "");
            Infragistics.Win.Appearance appearance139 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool132 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(11165));
            Infragistics.Win.Appearance appearance140 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool182 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(10886), "");
            Infragistics.Win.Appearance appearance141 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool133 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7322));
            Infragistics.Win.Appearance appearance142 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool134 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(10855));
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool135 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7370));
            Infragistics.Win.Appearance appearance143 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool136 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(7355));
            Infragistics.Win.Appearance appearance144 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool137 = new Infragistics.Win.UltraWinToolbars.ButtonTool(A.TX.L(6173));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool53 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(13347));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool54 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(13445));
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool55 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(13460));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool183 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9077), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool184 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9041), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool185 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9092), "");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool56 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(13445));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool186 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9373), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool187 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5153), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool188 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5255), "");
            Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool57 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(A.TX.L(13460));
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool189 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9077), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool190 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9041), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool191 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9092), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool192 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(9373), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool193 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5153), "");
            Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool194 = new Infragistics.Win.UltraWinToolbars.StateButtonTool(A.TX.L(5255), "");
            Infragistics.Win.UltraWinDock.DockAreaPane dockAreaPane1 = new Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedRight, new System.Guid(A.TX.L(13475)));
            Infragistics.Win.UltraWinDock.DockableControlPane dockableControlPane1 = new Infragistics.Win.UltraWinDock.DockableControlPane(new System.Guid(A.TX.L(13548)), new System.Guid(A.TX.L(13621)), -1, new System.Guid(A.TX.L(13475)), 0);
            Infragistics.Win.Appearance appearance145 = new Infragistics.Win.Appearance();
            this.Catalog = new Brivelin.CyCatalog.Catalog();
            this.GetGeoGroupBox = new Infragistics.Win.Misc.UltraGroupBox();
            this.GetGeoText = new System.Windows.Forms.TextBox();
            this.GetGeoListBox = new System.Windows.Forms.ListBox();
            this.SetGeoGroupBox = new Infragistics.Win.Misc.UltraGroupBox();
            this.SetGeoText = new System.Windows.Forms.TextBox();
            this.SetGeoListBox = new System.Windows.Forms.ListBox();
            this.DeviceImageList = new System.Windows.Forms.ImageList(this.components);
            this.MainToolbarsManager = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
            this.LargeImageList = new System.Windows.Forms.ImageList(this.components);
            this.MessagesList = new System.Windows.Forms.ListView();
            this.ultraStatusBar1 = new Infragistics.Win.UltraWinStatusBar.UltraStatusBar();
            this._MDIParent_Toolbars_Dock_Area_Left = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._MDIParent_Toolbars_Dock_Area_Right = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._MDIParent_Toolbars_Dock_Area_Top = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this._MDIParent_Toolbars_Dock_Area_Bottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.ultraTabbedMdiManager1 = new Infragistics.Win.UltraWinTabbedMdi.UltraTabbedMdiManager(this.components);
            this.ultraDockManager1 = new Infragistics.Win.UltraWinDock.UltraDockManager(this.components);
            this.imageListForAutoHideControl = new System.Windows.Forms.ImageList(this.components);
            this._1DockableWindowSplitterHost0Unpinned = new Infragistics.Win.UltraWinDock.UnpinnedTabArea();
            this._0DockableWindowSplitterHost0Unpinned = new Infragistics.Win.UltraWinDock.UnpinnedTabArea();
            this._2DockableWindowSplitterHost0Unpinned = new Infragistics.Win.UltraWinDock.UnpinnedTabArea();
            this._3DockableWindowSplitterHost0Unpinned = new Infragistics.Win.UltraWinDock.UnpinnedTabArea();
            this._0DockableWindowSplitterHost0AutoHideControl = new Infragistics.Win.UltraWinDock.AutoHideControl();
            this._0DockableWindowSplitterHost0Container = new Infragistics.Win.UltraWinDock.DockableWindow();
            this._0DockableWindowSplitterHost0 = new Infragistics.Win.UltraWinDock.WindowDockingArea();
            ((System.ComponentModel.ISupportInitialize)(this.Catalog)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.GetGeoGroupBox)).BeginInit();
            this.GetGeoGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.SetGeoGroupBox)).BeginInit();
            this.SetGeoGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.MainToolbarsManager)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraStatusBar1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTabbedMdiManager1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraDockManager1)).BeginInit();
            this._0DockableWindowSplitterHost0Container.SuspendLayout();
            this._0DockableWindowSplitterHost0.SuspendLayout();
            this.SuspendLayout();
            // 
            // Catalog
            // 
            this.Catalog.AllowDrop = true;
            resources.ApplyResources(this.Catalog, A.TX.L(13694));
            this.Catalog.Cursor = System.Windows.Forms.Cursors.Default;
            this.Catalog.Name = A.TX.L(13694);
            // 
            // GetGeoGroupBox
            // 
            this.GetGeoGroupBox.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.RectangularSolid;
            this.GetGeoGroupBox.Controls.Add(this.GetGeoText);
            this.GetGeoGroupBox.Controls.Add(this.GetGeoListBox);
            resources.ApplyResources(this.GetGeoGroupBox, A.TX.L(13709));
            this.GetGeoGroupBox.Name = A.TX.L(13709);
            this.GetGeoGroupBox.Enter += new System.EventHandler(this.GetGeoGroupBox_Enter);
            // 
            // GetGeoText
            // 
            this.GetGeoText.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.GetGeoText.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.GetGeoText, A.TX.L(13734));
            this.GetGeoText.Name = A.TX.L(13734);
            // 
            // GetGeoListBox
            // 
            this.GetGeoListBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.GetGeoListBox, A.TX.L(13757));
            this.GetGeoListBox.Name = A.TX.L(13757);
            this.GetGeoListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.GetGeoListBox.Leave += new System.EventHandler(this.GetGeoListBox_Leave);
            this.GetGeoListBox.MouseDown += new System.Windows.Forms.MouseEventHandler(this.GetGeoListBox_MouseDown);
            this.GetGeoListBox.MouseMove += new System.Windows.Forms.MouseEventHandler(this.GetGeoListBox_MouseMove);
            // 
            // SetGeoGroupBox
            // 
            this.SetGeoGroupBox.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.RectangularSolid;
            this.SetGeoGroupBox.Controls.Add(this.SetGeoText);
            this.SetGeoGroupBox.Controls.Add(this.SetGeoListBox);
            resources.ApplyResources(this.SetGeoGroupBox, A.TX.L(13780));
            this.SetGeoGroupBox.Name = A.TX.L(13780);
            this.SetGeoGroupBox.Enter += new System.EventHandler(this.SetGeoGroupBox_Enter);
            // 
            // SetGeoText
            // 
            this.SetGeoText.BackColor = System.Drawing.SystemColors.InactiveBorder;
            this.SetGeoText.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.SetGeoText, A.TX.L(13805));
            this.SetGeoText.Name = A.TX.L(13805);
            // 
            // SetGeoListBox
            // 
            this.SetGeoListBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            resources.ApplyResources(this.SetGeoListBox, A.TX.L(13828));
            this.SetGeoListBox.Name = A.TX.L(13828);
            this.SetGeoListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.SetGeoListBox.Leave += new System.EventHandler(this.SetGeoListBox_Leave);
            this.SetGeoListBox.MouseDown += new System.Windows.Forms.MouseEventHandler(this.SetGeoListBox_MouseDown);
            this.SetGeoListBox.MouseMove += new System.Windows.Forms.MouseEventHandler(this.SetGeoListBox_MouseMove);
            // 
            // DeviceImageList
            // 
            this.DeviceImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject(A.TX.L(13851))));
            this.DeviceImageList.TransparentColor = System.Drawing.Color.Magenta;
            this.DeviceImageList.Images.SetKeyName(0, @"");
            this.DeviceImageList.Images.SetKeyName(1, @"");
            this.DeviceImageList.Images.SetKeyName(2, @"");
            this.DeviceImageList.Images.SetKeyName(3, @"");
            this.DeviceImageList.Images.SetKeyName(4, @"");
            this.DeviceImageList.Images.SetKeyName(5, @"");
            this.DeviceImageList.Images.SetKeyName(6, @"");
            this.DeviceImageList.Images.SetKeyName(7, @"");
            this.DeviceImageList.Images.SetKeyName(8, @"");
            this.DeviceImageList.Images.SetKeyName(9, @"");
            this.DeviceImageList.Images.SetKeyName(10, @"");
            this.DeviceImageList.Images.SetKeyName(11, @"");
            this.DeviceImageList.Images.SetKeyName(12, @"");
            this.DeviceImageList.Images.SetKeyName(13, @"");
            this.DeviceImageList.Images.SetKeyName(14, @"");
            this.DeviceImageList.Images.SetKeyName(15, @"");
            this.DeviceImageList.Images.SetKeyName(16, @"");
            this.DeviceImageList.Images.SetKeyName(17, @"");
            this.DeviceImageList.Images.SetKeyName(18, @"");
            this.DeviceImageList.Images.SetKeyName(19, @"");
            this.DeviceImageList.Images.SetKeyName(20, @"");
            this.DeviceImageList.Images.SetKeyName(21, @"");
            this.DeviceImageList.Images.SetKeyName(22, @"");
            this.DeviceImageList.Images.SetKeyName(23, @"");
            this.DeviceImageList.Images.SetKeyName(24, @"");
            this.DeviceImageList.Images.SetKeyName(25, @"");
            this.DeviceImageList.Images.SetKeyName(26, @"");
            this.DeviceImageList.Images.SetKeyName(27, @"");
            this.DeviceImageList.Images.SetKeyName(28, @"");
            this.DeviceImageList.Images.SetKeyName(29, @"");
            this.DeviceImageList.Images.SetKeyName(30, @"");
            this.DeviceImageList.Images.SetKeyName(31, @"");
            this.DeviceImageList.Images.SetKeyName(32, @"");
            this.DeviceImageList.Images.SetKeyName(33, @"");
            this.DeviceImageList.Images.SetKeyName(34, @"");
            this.DeviceImageList.Images.SetKeyName(35, @"");
            this.DeviceImageList.Images.SetKeyName(36, @"");
            this.DeviceImageList.Images.SetKeyName(37, @"");
            this.DeviceImageList.Images.SetKeyName(38, @"");
            this.DeviceImageList.Images.SetKeyName(39, @"");
            this.DeviceImageList.Images.SetKeyName(40, @"");
            this.DeviceImageList.Images.SetKeyName(41, @"");
            this.DeviceImageList.Images.SetKeyName(42, @"");
            this.DeviceImageList.Images.SetKeyName(43, @"");
            this.DeviceImageList.Images.SetKeyName(44, @"");
            this.DeviceImageList.Images.SetKeyName(45, @"");
            this.DeviceImageList.Images.SetKeyName(46, @"");
            this.DeviceImageList.Images.SetKeyName(47, @"");
            this.DeviceImageList.Images.SetKeyName(48, @"");
            this.DeviceImageList.Images.SetKeyName(49, @"");
            this.DeviceImageList.Images.SetKeyName(50, @"");
            this.DeviceImageList.Images.SetKeyName(51, @"");
            this.DeviceImageList.Images.SetKeyName(52, @"");
            this.DeviceImageList.Images.SetKeyName(53, @"");
            this.DeviceImageList.Images.SetKeyName(54, @"");
            this.DeviceImageList.Images.SetKeyName(55, @"");
            this.DeviceImageList.Images.SetKeyName(56, @"");
            this.DeviceImageList.Images.SetKeyName(57, @"");
            this.DeviceImageList.Images.SetKeyName(58, @"");
            this.DeviceImageList.Images.SetKeyName(59, @"");
            this.DeviceImageList.Images.SetKeyName(60, @"");
            this.DeviceImageList.Images.SetKeyName(61, @"");
            this.DeviceImageList.Images.SetKeyName(62, @"");
            this.DeviceImageList.Images.SetKeyName(63, @"");
            this.DeviceImageList.Images.SetKeyName(64, @"");
            this.DeviceImageList.Images.SetKeyName(65, @"");
            this.DeviceImageList.Images.SetKeyName(66, @"");
            this.DeviceImageList.Images.SetKeyName(67, @"");
            this.DeviceImageList.Images.SetKeyName(68, @"");
            this.DeviceImageList.Images.SetKeyName(69, @"");
            this.DeviceImageList.Images.SetKeyName(70, @"");
            this.DeviceImageList.Images.SetKeyName(71, @"");
            this.DeviceImageList.Images.SetKeyName(72, @"");
            this.DeviceImageList.Images.SetKeyName(73, @"");
            this.DeviceImageList.Images.SetKeyName(74, @"");
            this.DeviceImageList.Images.SetKeyName(75, @"");
            this.DeviceImageList.Images.SetKeyName(76, @"");
            this.DeviceImageList.Images.SetKeyName(77, @"");
            this.DeviceImageList.Images.SetKeyName(78, @"");
            this.DeviceImageList.Images.SetKeyName(79, @"");
            this.DeviceImageList.Images.SetKeyName(80, @"");
            this.DeviceImageList.Images.SetKeyName(81, @"");
            this.DeviceImageList.Images.SetKeyName(82, @"");
            this.DeviceImageList.Images.SetKeyName(83, @"");
            this.DeviceImageList.Images.SetKeyName(84, @"");
            this.DeviceImageList.Images.SetKeyName(85, @"");
            this.DeviceImageList.Images.SetKeyName(86, @"");
            this.DeviceImageList.Images.SetKeyName(87, @"");
            this.DeviceImageList.Images.SetKeyName(88, @"");
            this.DeviceImageList.Images.SetKeyName(89, @"");
            this.DeviceImageList.Images.SetKeyName(90, @"");
            this.DeviceImageList.Images.SetKeyName(91, @"");
            this.DeviceImageList.Images.SetKeyName(92, @"");
            this.DeviceImageList.Images.SetKeyName(93, @"");
            this.DeviceImageList.Images.SetKeyName(94, @"");
            this.DeviceImageList.Images.SetKeyName(95, @"");
            this.DeviceImageList.Images.SetKeyName(96, @"");
            this.DeviceImageList.Images.SetKeyName(97, @"");
            this.DeviceImageList.Images.SetKeyName(98, @"");
            this.DeviceImageList.Images.SetKeyName(99, @"");
            this.DeviceImageList.Images.SetKeyName(100, @"");
            this.DeviceImageList.Images.SetKeyName(101, @"");
            this.DeviceImageList.Images.SetKeyName(102, @"");
            this.DeviceImageList.Images.SetKeyName(103, @"");
            this.DeviceImageList.Images.SetKeyName(104, @"");
            this.DeviceImageList.Images.SetKeyName(105, @"");
            this.DeviceImageList.Images.SetKeyName(106, @"");
            this.DeviceImageList.Images.SetKeyName(107, @"");
            this.DeviceImageList.Images.SetKeyName(108, @"");
            this.DeviceImageList.Images.SetKeyName(109, A.TX.L(13902));
            this.DeviceImageList.Images.SetKeyName(110, A.TX.L(13939));
            this.DeviceImageList.Images.SetKeyName(111, A.TX.L(13972));
            this.DeviceImageList.Images.SetKeyName(112, A.TX.L(14011));
            this.DeviceImageList.Images.SetKeyName(113, A.TX.L(14034));
            this.DeviceImageList.Images.SetKeyName(114, A.TX.L(14075));
            this.DeviceImageList.Images.SetKeyName(115, A.TX.L(14114));
            this.DeviceImageList.Images.SetKeyName(116, A.TX.L(14153));
            this.DeviceImageList.Images.SetKeyName(117, A.TX.L(14190));
            this.DeviceImageList.Images.SetKeyName(118, A.TX.L(14209));
            this.DeviceImageList.Images.SetKeyName(119, A.TX.L(14242));
            this.DeviceImageList.Images.SetKeyName(120, A.TX.L(14269));
            this.DeviceImageList.Images.SetKeyName(121, A.TX.L(14310));
            this.DeviceImageList.Images.SetKeyName(122, A.TX.L(14361));
            this.DeviceImageList.Images.SetKeyName(123, A.TX.L(14420));
            this.DeviceImageList.Images.SetKeyName(124, A.TX.L(14479));
            this.DeviceImageList.Images.SetKeyName(125, A.TX.L(14524));
            this.DeviceImageList.Images.SetKeyName(126, A.TX.L(14569));
            this.DeviceImageList.Images.SetKeyName(127, A.TX.L(14596));
            this.DeviceImageList.Images.SetKeyName(128, A.TX.L(14637));
            this.DeviceImageList.Images.SetKeyName(129, A.TX.L(14664));
            this.DeviceImageList.Images.SetKeyName(130, A.TX.L(14707));
            this.DeviceImageList.Images.SetKeyName(131, A.TX.L(14760));
            this.DeviceImageList.Images.SetKeyName(132, A.TX.L(14789));
            this.DeviceImageList.Images.SetKeyName(133, A.TX.L(14824));
            this.DeviceImageList.Images.SetKeyName(134, A.TX.L(14851));
            this.DeviceImageList.Images.SetKeyName(135, A.TX.L(14890));
            this.DeviceImageList.Images.SetKeyName(136, A.TX.L(14921));
            this.DeviceImageList.Images.SetKeyName(137, A.TX.L(14944));
            // 
            // MainToolbarsManager
            // 
            this.MainToolbarsManager.DesignerFlags = 1;
            this.MainToolbarsManager.DockWithinContainer = this;
            this.MainToolbarsManager.DockWithinContainerBaseType = typeof(System.Windows.Forms.Form);
            this.MainToolbarsManager.ImageListLarge = this.LargeImageList;
            this.MainToolbarsManager.ImageListSmall = this.DeviceImageList;
            this.MainToolbarsManager.OptionSets.Add(optionSet1);
            this.MainToolbarsManager.OptionSets.Add(optionSet2);
            this.MainToolbarsManager.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.AllowImageEditing;
            this.MainToolbarsManager.ShowFullMenusDelay = 500;
            ultraToolbar1.DockedColumn = 0;
            ultraToolbar1.DockedRow = 0;
            ultraToolbar1.IsMainMenuBar = true;
            ultraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            popupMenuTool1,
            popupMenuTool2,
            popupMenuTool3,
            popupMenuTool4,
            popupMenuTool5,
            popupMenuTool6,
            popupMenuTool7});
            resources.ApplyResources(ultraToolbar1, A.TX.L(14967));
            ultraToolbar2.DockedColumn = 0;
            ultraToolbar2.DockedRow = 1;
            buttonTool5.InstanceProps.IsFirstInGroup = true;
            buttonTool6.InstanceProps.IsFirstInGroup = true;
            popupControlContainerTool1.InstanceProps.IsFirstInGroup = true;
            buttonTool10.InstanceProps.IsFirstInGroup = true;
            buttonTool14.InstanceProps.IsFirstInGroup = true;
            stateButtonTool1.InstanceProps.IsFirstInGroup = true;
            ultraToolbar2.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool1,
            buttonTool2,
            buttonTool3,
            buttonTool4,
            buttonTool5,
            buttonTool6,
            buttonTool7,
            buttonTool8,
            buttonTool9,
            popupControlContainerTool1,
            popupControlContainerTool2,
            buttonTool10,
            buttonTool11,
            buttonTool12,
            buttonTool13,
            buttonTool14,
            stateButtonTool1,
            stateButtonTool2,
            stateButtonTool3,
            stateButtonTool4,
            stateButtonTool5});
            resources.ApplyResources(ultraToolbar2, A.TX.L(14994));
            ultraToolbar3.DockedColumn = 0;
            ultraToolbar3.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
            ultraToolbar3.DockedRow = 0;
            ultraToolbar3.FloatingSize = new System.Drawing.Size(165, 22);
            stateButtonTool6.InstanceProps.IsFirstInGroup = true;
            ultraToolbar3.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            popupMenuTool8,
            stateButtonTool6,
            popupMenuTool9,
            stateButtonTool7,
            popupMenuTool10,
            popupMenuTool11});
            resources.ApplyResources(ultraToolbar3, A.TX.L(15021));
            ultraToolbar4.DockedColumn = 0;
            ultraToolbar4.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
            ultraToolbar4.DockedRow = 1;
            ultraToolbar4.FloatingLocation = new System.Drawing.Point(1523, 688);
            ultraToolbar4.FloatingSize = new System.Drawing.Size(364, 154);
            stateButtonTool8.Checked = true;
            stateButtonTool8.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool9.Checked = true;
            stateButtonTool9.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool10.Checked = true;
            stateButtonTool10.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool11.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool12.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool13.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool14.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool15.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool16.Checked = true;
            stateButtonTool17.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool18.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool19.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool20.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool21.Checked = true;
            stateButtonTool21.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool22.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool23.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool24.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool25.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool26.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool27.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool28.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool29.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool30.Checked = true;
            stateButtonTool30.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool31.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool32.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool33.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool34.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool35.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool36.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool37.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool38.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool39.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool40.Checked = true;
            stateButtonTool40.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool41.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool42.Checked = true;
            stateButtonTool42.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool43.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool44.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool45.Checked = true;
            stateButtonTool45.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool46.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool47.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool48.Checked = true;
            stateButtonTool48.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool49.Checked = true;
            stateButtonTool49.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool50.Checked = true;
            stateButtonTool50.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool51.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool52.Checked = true;
            stateButtonTool52.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool53.Checked = true;
            stateButtonTool53.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool54.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool55.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool56.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool57.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool58.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool59.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool60.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            stateButtonTool61.Checked = true;
            ultraToolbar4.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            stateButtonTool8,
            stateButtonTool9,
            stateButtonTool10,
            stateButtonTool11,
            stateButtonTool12,
            stateButtonTool13,
            stateButtonTool14,
            stateButtonTool15,
            stateButtonTool16,
            stateButtonTool17,
            stateButtonTool18,
            stateButtonTool19,
            stateButtonTool20,
            stateButtonTool21,
            stateButtonTool22,
            stateButtonTool23,
            stateButtonTool24,
            stateButtonTool25,
            stateButtonTool26,
            stateButtonTool27,
            stateButtonTool28,
            stateButtonTool29,
            stateButtonTool30,
            stateButtonTool31,
            stateButtonTool32,
            stateButtonTool33,
            stateButtonTool34,
            stateButtonTool35,
            stateButtonTool36,
            stateButtonTool37,
            stateButtonTool38,
            stateButtonTool39,
            stateButtonTool40,
            stateButtonTool41,
            stateButtonTool42,
            stateButtonTool43,
            stateButtonTool44,
            stateButtonTool45,
            stateButtonTool46,
            stateButtonTool47,
            stateButtonTool48,
            stateButtonTool49,
            stateButtonTool50,
            stateButtonTool51,
            stateButtonTool52,
            stateButtonTool53,
            stateButtonTool54,
            stateButtonTool55,
            buttonTool15,
            stateButtonTool56,
            stateButtonTool57,
            stateButtonTool58,
            stateButtonTool59,
            stateButtonTool60,
            buttonTool16,
            buttonTool17,
            buttonTool18,
            buttonTool19,
            buttonTool20,
            buttonTool21,
            buttonTool22,
            buttonTool23,
            buttonTool24,
            buttonTool25,
            buttonTool26,
            buttonTool27,
            stateButtonTool61,
            buttonTool28});
            resources.ApplyResources(ultraToolbar4, A.TX.L(15048));
            ultraToolbar5.DockedColumn = 0;
            ultraToolbar5.DockedRow = 2;
            stateButtonTool63.Checked = true;
            stateButtonTool63.InstanceProps.IsFirstInGroup = true;
            buttonTool35.InstanceProps.IsFirstInGroup = true;
            ultraToolbar5.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool29,
            buttonTool30,
            stateButtonTool62,
            buttonTool31,
            stateButtonTool63,
            buttonTool32,
            buttonTool33,
            buttonTool34,
            buttonTool35,
            buttonTool36});
            resources.ApplyResources(ultraToolbar5, A.TX.L(15075));
            ultraToolbar6.DockedColumn = 0;
            ultraToolbar6.DockedRow = 4;
            resources.ApplyResources(ultraToolbar6, A.TX.L(15102));
            ultraToolbar7.DockedColumn = 0;
            ultraToolbar7.DockedRow = 3;
            stateButtonTool65.InstanceProps.IsFirstInGroup = true;
            popupMenuTool13.InstanceProps.IsFirstInGroup = true;
            buttonTool37.InstanceProps.IsFirstInGroup = true;
            buttonTool40.InstanceProps.IsFirstInGroup = true;
            comboBoxTool1.InstanceProps.IsFirstInGroup = true;
            ultraToolbar7.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            popupMenuTool12,
            stateButtonTool64,
            stateButtonTool65,
            popupMenuTool13,
            buttonTool37,
            buttonTool38,
            buttonTool39,
            buttonTool40,
            buttonTool41,
            comboBoxTool1,
            buttonTool42});
            resources.ApplyResources(ultraToolbar7, A.TX.L(15129));
            ultraToolbar8.DockedColumn = 1;
            ultraToolbar8.DockedRow = 4;
            ultraToolbar8.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            popupMenuTool14});
            resources.ApplyResources(ultraToolbar8, A.TX.L(15156));
            ultraToolbar9.DockedColumn = 2;
            ultraToolbar9.DockedRow = 4;
            resources.ApplyResources(ultraToolbar9, A.TX.L(15183));
            this.MainToolbarsManager.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            ultraToolbar1,
            ultraToolbar2,
            ultraToolbar3,
            ultraToolbar4,
            ultraToolbar5,
            ultraToolbar6,
            ultraToolbar7,
            ultraToolbar8,
            ultraToolbar9});
            this.MainToolbarsManager.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
            resources.ApplyResources(popupMenuTool15.SharedPropsInternal, A.TX.L(15210));
            buttonTool46.InstanceProps.IsFirstInGroup = true;
            popupMenuTool16.InstanceProps.IsFirstInGroup = true;
            buttonTool49.InstanceProps.IsFirstInGroup = true;
            buttonTool50.InstanceProps.IsFirstInGroup = true;
            buttonTool51.InstanceProps.IsFirstInGroup = true;
            buttonTool53.InstanceProps.IsFirstInGroup = true;
            popupMenuTool15.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool43,
            buttonTool44,
            buttonTool45,
            buttonTool46,
            buttonTool47,
            buttonTool48,
            popupMenuTool16,
            buttonTool49,
            buttonTool50,
            buttonTool51,
            buttonTool52,
            buttonTool53,
            listTool1});
            popupMenuTool15.ForceApplyResources = A.TX.L(15281);
            appearance1.Image = 0;
            buttonTool54.SharedPropsInternal.AppearancesSmall.Appearance = appearance1;
            resources.ApplyResources(buttonTool54.SharedPropsInternal, A.TX.L(15320));
            buttonTool54.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlN;
            buttonTool54.ForceApplyResources = A.TX.L(15281);
            appearance2.Image = 1;
            buttonTool55.SharedPropsInternal.AppearancesSmall.Appearance = appearance2;
            resources.ApplyResources(buttonTool55.SharedPropsInternal, A.TX.L(15385));
            buttonTool55.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
            buttonTool55.ForceApplyResources = A.TX.L(15281);
            appearance3.Image = 2;
            buttonTool56.SharedPropsInternal.AppearancesSmall.Appearance = appearance3;
            resources.ApplyResources(buttonTool56.SharedPropsInternal, A.TX.L(15450));
            buttonTool56.SharedPropsInternal.Enabled = false;
            buttonTool56.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
            buttonTool56.ForceApplyResources = A.TX.L(15281);
            appearance4.Image = 5;
            buttonTool57.SharedPropsInternal.AppearancesSmall.Appearance = appearance4;
            resources.ApplyResources(buttonTool57.SharedPropsInternal, A.TX.L(15515));
            buttonTool57.SharedPropsInternal.Enabled = false;
            buttonTool57.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlX;
            buttonTool57.ForceApplyResources = A.TX.L(15281);
            appearance5.Image = 3;
            buttonTool58.SharedPropsInternal.AppearancesSmall.Appearance = appearance5;
            resources.ApplyResources(buttonTool58.SharedPropsInternal, A.TX.L(15580));
            buttonTool58.SharedPropsInternal.Enabled = false;
            buttonTool58.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlP;
            buttonTool58.ForceApplyResources = A.TX.L(15281);
            appearance6.Image = 6;
            buttonTool59.SharedPropsInternal.AppearancesSmall.Appearance = appearance6;
            resources.ApplyResources(buttonTool59.SharedPropsInternal, A.TX.L(15645));
            buttonTool59.SharedPropsInternal.Enabled = false;
            buttonTool59.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlC;
            buttonTool59.ForceApplyResources = A.TX.L(15281);
            appearance7.Image = 7;
            buttonTool60.SharedPropsInternal.AppearancesSmall.Appearance = appearance7;
            resources.ApplyResources(buttonTool60.SharedPropsInternal, A.TX.L(15710));
            buttonTool60.SharedPropsInternal.Enabled = false;
            buttonTool60.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlV;
            buttonTool60.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool17.SharedPropsInternal, A.TX.L(15775));
            buttonTool61.InstanceProps.IsFirstInGroup = true;
            popupMenuTool17.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            popupControlContainerTool3,
            popupControlContainerTool4,
            buttonTool61,
            buttonTool62,
            buttonTool63,
            buttonTool64});
            popupMenuTool17.ForceApplyResources = A.TX.L(15281);
            appearance8.Image = 8;
            buttonTool65.SharedPropsInternal.AppearancesSmall.Appearance = appearance8;
            resources.ApplyResources(buttonTool65.SharedPropsInternal, A.TX.L(15846));
            buttonTool65.SharedPropsInternal.Enabled = false;
            buttonTool65.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.Del;
            buttonTool65.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool66.SharedPropsInternal, A.TX.L(15911));
            buttonTool66.SharedPropsInternal.Enabled = false;
            buttonTool66.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool67.SharedPropsInternal, A.TX.L(15976));
            buttonTool67.SharedPropsInternal.Enabled = false;
            buttonTool67.ForceApplyResources = A.TX.L(15281);
            appearance9.Image = 18;
            buttonTool68.SharedPropsInternal.AppearancesSmall.Appearance = appearance9;
            resources.ApplyResources(buttonTool68.SharedPropsInternal, A.TX.L(16041));
            buttonTool68.SharedPropsInternal.Enabled = false;
            buttonTool68.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftS;
            buttonTool68.ForceApplyResources = A.TX.L(15281);
            listTool2.DisplayCheckmark = false;
            listTool2.MaxItemsToDisplay = 6;
            resources.ApplyResources(listTool2.SharedPropsInternal, A.TX.L(16106));
            listTool2.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool69.SharedPropsInternal, A.TX.L(16165));
            buttonTool69.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool18.SharedPropsInternal, A.TX.L(16230));
            stateButtonTool66.Checked = true;
            stateButtonTool66.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark;
            stateButtonTool67.Checked = true;
            stateButtonTool67.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark;
            popupMenuTool19.InstanceProps.IsFirstInGroup = true;
            buttonTool70.InstanceProps.IsFirstInGroup = true;
            popupMenuTool18.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            stateButtonTool66,
            stateButtonTool67,
            popupMenuTool19,
            buttonTool70});
            popupMenuTool18.ForceApplyResources = A.TX.L(15281);
            stateButtonTool68.Checked = true;
            stateButtonTool68.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark;
            resources.ApplyResources(stateButtonTool68.SharedPropsInternal, A.TX.L(16301));
            stateButtonTool68.ForceApplyResources = A.TX.L(15281);
            popupMenuTool20.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented;
            appearance10.Image = 12;
            popupMenuTool20.SharedPropsInternal.AppearancesSmall.Appearance = appearance10;
            resources.ApplyResources(popupMenuTool20.SharedPropsInternal, A.TX.L(16376));
            popupMenuTool20.ForceApplyResources = A.TX.L(15281);
            appearance11.Image = 11;
            stateButtonTool69.SharedPropsInternal.AppearancesSmall.Appearance = appearance11;
            resources.ApplyResources(stateButtonTool69.SharedPropsInternal, A.TX.L(16447));
            stateButtonTool69.ForceApplyResources = A.TX.L(15281);
            appearance12.Image = 19;
            stateButtonTool70.SharedPropsInternal.AppearancesSmall.Appearance = appearance12;
            resources.ApplyResources(stateButtonTool70.SharedPropsInternal, A.TX.L(16522));
            stateButtonTool70.ForceApplyResources = A.TX.L(15281);
            stateButtonTool71.Checked = true;
            appearance13.Image = 20;
            stateButtonTool71.SharedPropsInternal.AppearancesSmall.Appearance = appearance13;
            resources.ApplyResources(stateButtonTool71.SharedPropsInternal, A.TX.L(16597));
            stateButtonTool71.ForceApplyResources = A.TX.L(15281);
            appearance14.Image = 21;
            stateButtonTool72.SharedPropsInternal.AppearancesSmall.Appearance = appearance14;
            resources.ApplyResources(stateButtonTool72.SharedPropsInternal, A.TX.L(16672));
            stateButtonTool72.ForceApplyResources = A.TX.L(15281);
            popupMenuTool21.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented;
            appearance15.Image = 22;
            popupMenuTool21.SharedPropsInternal.AppearancesSmall.Appearance = appearance15;
            resources.ApplyResources(popupMenuTool21.SharedPropsInternal, A.TX.L(16747));
            stateButtonTool73.Checked = true;
            popupMenuTool21.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            stateButtonTool73,
            stateButtonTool74,
            stateButtonTool75,
            stateButtonTool76,
            stateButtonTool77,
            stateButtonTool78});
            popupMenuTool21.ForceApplyResources = A.TX.L(15281);
            stateButtonTool79.Checked = true;
            appearance16.Image = 22;
            stateButtonTool79.SharedPropsInternal.AppearancesSmall.Appearance = appearance16;
            resources.ApplyResources(stateButtonTool79.SharedPropsInternal, A.TX.L(16818));
            stateButtonTool79.ForceApplyResources = A.TX.L(15281);
            appearance17.Image = 23;
            stateButtonTool80.SharedPropsInternal.AppearancesSmall.Appearance = appearance17;
            resources.ApplyResources(stateButtonTool80.SharedPropsInternal, A.TX.L(16893));
            stateButtonTool80.ForceApplyResources = A.TX.L(15281);
            appearance18.Image = 24;
            stateButtonTool81.SharedPropsInternal.AppearancesSmall.Appearance = appearance18;
            resources.ApplyResources(stateButtonTool81.SharedPropsInternal, A.TX.L(16968));
            stateButtonTool81.ForceApplyResources = A.TX.L(15281);
            appearance19.Image = 25;
            stateButtonTool82.SharedPropsInternal.AppearancesSmall.Appearance = appearance19;
            resources.ApplyResources(stateButtonTool82.SharedPropsInternal, A.TX.L(17043));
            stateButtonTool82.ForceApplyResources = A.TX.L(15281);
            appearance20.Image = 26;
            stateButtonTool83.SharedPropsInternal.AppearancesSmall.Appearance = appearance20;
            resources.ApplyResources(stateButtonTool83.SharedPropsInternal, A.TX.L(17118));
            stateButtonTool83.ForceApplyResources = A.TX.L(15281);
            popupMenuTool22.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented;
            appearance21.Image = 42;
            popupMenuTool22.SharedPropsInternal.AppearancesSmall.Appearance = appearance21;
            resources.ApplyResources(popupMenuTool22.SharedPropsInternal, A.TX.L(17193));
            stateButtonTool84.Checked = true;
            popupMenuTool22.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            stateButtonTool84,
            stateButtonTool85,
            stateButtonTool86,
            stateButtonTool87});
            popupMenuTool22.ForceApplyResources = A.TX.L(15281);
            stateButtonTool88.Checked = true;
            appearance22.Image = 84;
            stateButtonTool88.SharedPropsInternal.AppearancesSmall.Appearance = appearance22;
            resources.ApplyResources(stateButtonTool88.SharedPropsInternal, A.TX.L(17264));
            stateButtonTool88.ForceApplyResources = A.TX.L(15281);
            appearance23.Image = 86;
            stateButtonTool89.SharedPropsInternal.AppearancesSmall.Appearance = appearance23;
            resources.ApplyResources(stateButtonTool89.SharedPropsInternal, A.TX.L(17339));
            stateButtonTool89.ForceApplyResources = A.TX.L(15281);
            appearance24.Image = 48;
            stateButtonTool90.SharedPropsInternal.AppearancesSmall.Appearance = appearance24;
            resources.ApplyResources(stateButtonTool90.SharedPropsInternal, A.TX.L(17414));
            stateButtonTool90.ForceApplyResources = A.TX.L(15281);
            appearance25.Image = 49;
            stateButtonTool91.SharedPropsInternal.AppearancesSmall.Appearance = appearance25;
            resources.ApplyResources(stateButtonTool91.SharedPropsInternal, A.TX.L(17489));
            stateButtonTool91.ForceApplyResources = A.TX.L(15281);
            stateButtonTool92.Checked = true;
            appearance26.Image = 27;
            stateButtonTool92.SharedPropsInternal.AppearancesSmall.Appearance = appearance26;
            resources.ApplyResources(stateButtonTool92.SharedPropsInternal, A.TX.L(17564));
            stateButtonTool92.ForceApplyResources = A.TX.L(15281);
            appearance27.Image = 28;
            stateButtonTool93.SharedPropsInternal.AppearancesSmall.Appearance = appearance27;
            resources.ApplyResources(stateButtonTool93.SharedPropsInternal, A.TX.L(17639));
            stateButtonTool93.ForceApplyResources = A.TX.L(15281);
            appearance28.Image = 29;
            stateButtonTool94.SharedPropsInternal.AppearancesSmall.Appearance = appearance28;
            resources.ApplyResources(stateButtonTool94.SharedPropsInternal, A.TX.L(17714));
            stateButtonTool94.ForceApplyResources = A.TX.L(15281);
            appearance29.Image = 30;
            stateButtonTool95.SharedPropsInternal.AppearancesSmall.Appearance = appearance29;
            resources.ApplyResources(stateButtonTool95.SharedPropsInternal, A.TX.L(17789));
            stateButtonTool95.ForceApplyResources = A.TX.L(15281);
            appearance30.Image = 31;
            stateButtonTool96.SharedPropsInternal.AppearancesSmall.Appearance = appearance30;
            resources.ApplyResources(stateButtonTool96.SharedPropsInternal, A.TX.L(17864));
            stateButtonTool96.ForceApplyResources = A.TX.L(15281);
            appearance31.Image = 32;
            stateButtonTool97.SharedPropsInternal.AppearancesSmall.Appearance = appearance31;
            resources.ApplyResources(stateButtonTool97.SharedPropsInternal, A.TX.L(17939));
            stateButtonTool97.ForceApplyResources = A.TX.L(15281);
            appearance32.Image = 119;
            stateButtonTool98.SharedPropsInternal.AppearancesSmall.Appearance = appearance32;
            resources.ApplyResources(stateButtonTool98.SharedPropsInternal, A.TX.L(18014));
            stateButtonTool98.ForceApplyResources = A.TX.L(15281);
            appearance33.Image = 33;
            stateButtonTool99.SharedPropsInternal.AppearancesSmall.Appearance = appearance33;
            resources.ApplyResources(stateButtonTool99.SharedPropsInternal, A.TX.L(18089));
            stateButtonTool99.ForceApplyResources = A.TX.L(15281);
            stateButtonTool100.Checked = true;
            appearance34.Image = 85;
            stateButtonTool100.SharedPropsInternal.AppearancesSmall.Appearance = appearance34;
            resources.ApplyResources(stateButtonTool100.SharedPropsInternal, A.TX.L(18164));
            stateButtonTool100.ForceApplyResources = A.TX.L(15281);
            stateButtonTool101.Checked = true;
            appearance35.Image = 87;
            stateButtonTool101.SharedPropsInternal.AppearancesSmall.Appearance = appearance35;
            resources.ApplyResources(stateButtonTool101.SharedPropsInternal, A.TX.L(18241));
            stateButtonTool101.ForceApplyResources = A.TX.L(15281);
            stateButtonTool102.Checked = true;
            appearance36.Image = 25;
            stateButtonTool102.SharedPropsInternal.AppearancesSmall.Appearance = appearance36;
            resources.ApplyResources(stateButtonTool102.SharedPropsInternal, A.TX.L(18318));
            stateButtonTool102.ForceApplyResources = A.TX.L(15281);
            appearance37.Image = 35;
            stateButtonTool103.SharedPropsInternal.AppearancesSmall.Appearance = appearance37;
            resources.ApplyResources(stateButtonTool103.SharedPropsInternal, A.TX.L(18395));
            stateButtonTool103.ForceApplyResources = A.TX.L(15281);
            appearance38.Image = 36;
            stateButtonTool104.SharedPropsInternal.AppearancesSmall.Appearance = appearance38;
            resources.ApplyResources(stateButtonTool104.SharedPropsInternal, A.TX.L(18472));
            stateButtonTool104.ForceApplyResources = A.TX.L(15281);
            appearance39.Image = 37;
            stateButtonTool105.SharedPropsInternal.AppearancesSmall.Appearance = appearance39;
            resources.ApplyResources(stateButtonTool105.SharedPropsInternal, A.TX.L(18549));
            stateButtonTool105.ForceApplyResources = A.TX.L(15281);
            appearance40.Image = 38;
            stateButtonTool106.SharedPropsInternal.AppearancesSmall.Appearance = appearance40;
            resources.ApplyResources(stateButtonTool106.SharedPropsInternal, A.TX.L(18626));
            stateButtonTool106.ForceApplyResources = A.TX.L(15281);
            appearance41.Image = 39;
            stateButtonTool107.SharedPropsInternal.AppearancesSmall.Appearance = appearance41;
            resources.ApplyResources(stateButtonTool107.SharedPropsInternal, A.TX.L(18703));
            stateButtonTool107.ForceApplyResources = A.TX.L(15281);
            stateButtonTool108.Checked = true;
            appearance42.Image = 26;
            stateButtonTool108.SharedPropsInternal.AppearancesSmall.Appearance = appearance42;
            resources.ApplyResources(stateButtonTool108.SharedPropsInternal, A.TX.L(18780));
            stateButtonTool108.ForceApplyResources = A.TX.L(15281);
            appearance43.Image = 40;
            stateButtonTool109.SharedPropsInternal.AppearancesSmall.Appearance = appearance43;
            resources.ApplyResources(stateButtonTool109.SharedPropsInternal, A.TX.L(18857));
            stateButtonTool109.ForceApplyResources = A.TX.L(15281);
            appearance44.Image = 41;
            stateButtonTool110.SharedPropsInternal.AppearancesSmall.Appearance = appearance44;
            resources.ApplyResources(stateButtonTool110.SharedPropsInternal, A.TX.L(18934));
            stateButtonTool110.ForceApplyResources = A.TX.L(15281);
            stateButtonTool111.Checked = true;
            appearance45.Image = 11;
            stateButtonTool111.SharedPropsInternal.AppearancesSmall.Appearance = appearance45;
            resources.ApplyResources(stateButtonTool111.SharedPropsInternal, A.TX.L(19011));
            stateButtonTool111.ForceApplyResources = A.TX.L(15281);
            stateButtonTool112.Checked = true;
            appearance46.Image = 52;
            stateButtonTool112.SharedPropsInternal.AppearancesSmall.Appearance = appearance46;
            resources.ApplyResources(stateButtonTool112.SharedPropsInternal, A.TX.L(19088));
            stateButtonTool112.ForceApplyResources = A.TX.L(15281);
            stateButtonTool113.Checked = true;
            appearance47.Image = 48;
            stateButtonTool113.SharedPropsInternal.AppearancesSmall.Appearance = appearance47;
            resources.ApplyResources(stateButtonTool113.SharedPropsInternal, A.TX.L(19165));
            stateButtonTool113.ForceApplyResources = A.TX.L(15281);
            stateButtonTool114.Checked = true;
            appearance48.Image = 49;
            stateButtonTool114.SharedPropsInternal.AppearancesSmall.Appearance = appearance48;
            resources.ApplyResources(stateButtonTool114.SharedPropsInternal, A.TX.L(19242));
            stateButtonTool114.ForceApplyResources = A.TX.L(15281);
            appearance49.Image = 53;
            buttonTool71.SharedPropsInternal.AppearancesSmall.Appearance = appearance49;
            resources.ApplyResources(buttonTool71.SharedPropsInternal, A.TX.L(19319));
            buttonTool71.SharedPropsInternal.Enabled = false;
            buttonTool71.ForceApplyResources = A.TX.L(15281);
            appearance50.Image = 54;
            buttonTool72.SharedPropsInternal.AppearancesSmall.Appearance = appearance50;
            resources.ApplyResources(buttonTool72.SharedPropsInternal, A.TX.L(19384));
            buttonTool72.SharedPropsInternal.Enabled = false;
            buttonTool72.ForceApplyResources = A.TX.L(15281);
            appearance51.Image = 55;
            buttonTool73.SharedPropsInternal.AppearancesSmall.Appearance = appearance51;
            resources.ApplyResources(buttonTool73.SharedPropsInternal, A.TX.L(19449));
            buttonTool73.SharedPropsInternal.Enabled = false;
            buttonTool73.ForceApplyResources = A.TX.L(15281);
            appearance52.Image = 56;
            buttonTool74.SharedPropsInternal.AppearancesSmall.Appearance = appearance52;
            resources.ApplyResources(buttonTool74.SharedPropsInternal, A.TX.L(19514));
            buttonTool74.SharedPropsInternal.Enabled = false;
            buttonTool74.ForceApplyResources = A.TX.L(15281);
            appearance53.Image = 57;
            buttonTool75.SharedPropsInternal.AppearancesSmall.Appearance = appearance53;
            resources.ApplyResources(buttonTool75.SharedPropsInternal, A.TX.L(19579));
            buttonTool75.SharedPropsInternal.Enabled = false;
            buttonTool75.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F5;
            buttonTool75.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool23.SharedPropsInternal, A.TX.L(19644));
            popupMenuTool23.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool76,
            buttonTool77,
            buttonTool78,
            buttonTool79});
            popupMenuTool23.ForceApplyResources = A.TX.L(15281);
            appearance54.Image = 58;
            buttonTool80.SharedPropsInternal.AppearancesSmall.Appearance = appearance54;
            resources.ApplyResources(buttonTool80.SharedPropsInternal, A.TX.L(19715));
            buttonTool80.ForceApplyResources = A.TX.L(15281);
            appearance55.Image = 59;
            buttonTool81.SharedPropsInternal.AppearancesSmall.Appearance = appearance55;
            resources.ApplyResources(buttonTool81.SharedPropsInternal, A.TX.L(19780));
            buttonTool81.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool24.SharedPropsInternal, A.TX.L(19845));
            stateButtonTool116.Checked = true;
            stateButtonTool116.InstanceProps.IsFirstInGroup = true;
            popupMenuTool24.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool82,
            buttonTool83,
            stateButtonTool115,
            stateButtonTool116,
            buttonTool84,
            buttonTool85,
            buttonTool86,
            buttonTool87,
            mdiWindowListTool1});
            popupMenuTool24.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool25.SharedPropsInternal, A.TX.L(19916));
            popupMenuTool26.InstanceProps.IsFirstInGroup = true;
            buttonTool88.InstanceProps.IsFirstInGroup = true;
            buttonTool91.InstanceProps.IsFirstInGroup = true;
            popupMenuTool25.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            popupMenuTool26,
            buttonTool88,
            buttonTool89,
            buttonTool90,
            buttonTool91});
            popupMenuTool25.ForceApplyResources = A.TX.L(15281);
            stateButtonTool117.Checked = true;
            appearance56.Image = 60;
            stateButtonTool117.SharedPropsInternal.AppearancesSmall.Appearance = appearance56;
            resources.ApplyResources(stateButtonTool117.SharedPropsInternal, A.TX.L(19987));
            stateButtonTool117.ForceApplyResources = A.TX.L(15281);
            appearance57.Image = 61;
            buttonTool92.SharedPropsInternal.AppearancesSmall.Appearance = appearance57;
            resources.ApplyResources(buttonTool92.SharedPropsInternal, A.TX.L(20064));
            buttonTool92.ForceApplyResources = A.TX.L(15281);
            appearance58.Image = 63;
            buttonTool93.SharedPropsInternal.AppearancesSmall.Appearance = appearance58;
            resources.ApplyResources(buttonTool93.SharedPropsInternal, A.TX.L(20129));
            buttonTool93.ForceApplyResources = A.TX.L(15281);
            appearance59.Image = 62;
            buttonTool94.SharedPropsInternal.AppearancesSmall.Appearance = appearance59;
            resources.ApplyResources(buttonTool94.SharedPropsInternal, A.TX.L(20194));
            buttonTool94.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool95.SharedPropsInternal, A.TX.L(20259));
            buttonTool95.ForceApplyResources = A.TX.L(15281);
            mdiWindowListTool2.DisplayArrangeIconsCommand = Infragistics.Win.UltraWinToolbars.MdiWindowListCommandDisplayStyle.Hide;
            mdiWindowListTool2.DisplayCascadeCommand = Infragistics.Win.UltraWinToolbars.MdiWindowListCommandDisplayStyle.Hide;
            mdiWindowListTool2.DisplayCloseWindowsCommand = Infragistics.Win.UltraWinToolbars.MdiWindowListCommandDisplayStyle.Hide;
            mdiWindowListTool2.DisplayMinimizeCommand = Infragistics.Win.UltraWinToolbars.MdiWindowListCommandDisplayStyle.Hide;
            mdiWindowListTool2.DisplayTileHorizontalCommand = Infragistics.Win.UltraWinToolbars.MdiWindowListCommandDisplayStyle.Hide;
            mdiWindowListTool2.DisplayTileVerticalCommand = Infragistics.Win.UltraWinToolbars.MdiWindowListCommandDisplayStyle.Hide;
            mdiWindowListTool2.MoreItemsText = A.TX.L(20324);
            resources.ApplyResources(mdiWindowListTool2.SharedPropsInternal, A.TX.L(20361));
            mdiWindowListTool2.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool27.SharedPropsInternal, A.TX.L(20438));
            buttonTool98.InstanceProps.IsFirstInGroup = true;
            popupMenuTool27.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool96,
            buttonTool97,
            buttonTool98,
            popupMenuTool28,
            buttonTool99,
            buttonTool100,
            popupMenuTool29});
            popupMenuTool27.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool101.SharedPropsInternal, A.TX.L(20509));
            buttonTool101.SharedPropsInternal.Visible = false;
            buttonTool101.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool102.SharedPropsInternal, A.TX.L(20574));
            buttonTool102.ForceApplyResources = A.TX.L(15281);
            appearance60.Image = 64;
            buttonTool103.SharedPropsInternal.AppearancesSmall.Appearance = appearance60;
            resources.ApplyResources(buttonTool103.SharedPropsInternal, A.TX.L(20639));
            buttonTool103.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText;
            buttonTool103.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF1;
            buttonTool103.ForceApplyResources = A.TX.L(15281);
            appearance61.Image = 65;
            buttonTool104.SharedPropsInternal.AppearancesSmall.Appearance = appearance61;
            resources.ApplyResources(buttonTool104.SharedPropsInternal, A.TX.L(20704));
            buttonTool104.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF2;
            buttonTool104.SharedPropsInternal.Visible = false;
            buttonTool104.ForceApplyResources = A.TX.L(15281);
            appearance62.Image = 66;
            buttonTool105.SharedPropsInternal.AppearancesSmall.Appearance = appearance62;
            resources.ApplyResources(buttonTool105.SharedPropsInternal, A.TX.L(20769));
            buttonTool105.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF3;
            buttonTool105.SharedPropsInternal.Visible = false;
            buttonTool105.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool106.SharedPropsInternal, A.TX.L(20836));
            buttonTool106.ForceApplyResources = A.TX.L(15281);
            popupControlContainerTool5.ControlName = A.TX.L(13709);
            popupControlContainerTool5.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton;
            appearance63.Image = 9;
            popupControlContainerTool5.SharedPropsInternal.AppearancesSmall.Appearance = appearance63;
            resources.ApplyResources(popupControlContainerTool5.SharedPropsInternal, A.TX.L(20903));
            popupControlContainerTool5.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars;
            popupControlContainerTool5.SharedPropsInternal.Enabled = false;
            popupControlContainerTool5.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlZ;
            popupControlContainerTool5.ForceApplyResources = A.TX.L(15281);
            popupControlContainerTool6.ControlName = A.TX.L(13780);
            popupControlContainerTool6.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton;
            appearance64.Image = 10;
            popupControlContainerTool6.SharedPropsInternal.AppearancesSmall.Appearance = appearance64;
            resources.ApplyResources(popupControlContainerTool6.SharedPropsInternal, A.TX.L(20996));
            popupControlContainerTool6.SharedPropsInternal.Enabled = false;
            popupControlContainerTool6.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlY;
            popupControlContainerTool6.ForceApplyResources = A.TX.L(15281);
            stateButtonTool118.OptionSetKey = A.TX.L(5521);
            appearance65.Image = 67;
            stateButtonTool118.SharedPropsInternal.AppearancesSmall.Appearance = appearance65;
            resources.ApplyResources(stateButtonTool118.SharedPropsInternal, A.TX.L(21089));
            stateButtonTool118.ForceApplyResources = A.TX.L(15281);
            stateButtonTool119.OptionSetKey = A.TX.L(5521);
            appearance66.Image = 70;
            stateButtonTool119.SharedPropsInternal.AppearancesSmall.Appearance = appearance66;
            resources.ApplyResources(stateButtonTool119.SharedPropsInternal, A.TX.L(21166));
            stateButtonTool119.ForceApplyResources = A.TX.L(15281);
            stateButtonTool120.OptionSetKey = A.TX.L(5521);
            appearance67.Image = 71;
            stateButtonTool120.SharedPropsInternal.AppearancesSmall.Appearance = appearance67;
            resources.ApplyResources(stateButtonTool120.SharedPropsInternal, A.TX.L(21243));
            stateButtonTool120.ForceApplyResources = A.TX.L(15281);
            appearance68.Image = 72;
            stateButtonTool121.SharedPropsInternal.AppearancesSmall.Appearance = appearance68;
            resources.ApplyResources(stateButtonTool121.SharedPropsInternal, A.TX.L(21320));
            stateButtonTool121.ForceApplyResources = A.TX.L(15281);
            stateButtonTool122.OptionSetKey = A.TX.L(5713);
            appearance69.Image = 75;
            stateButtonTool122.SharedPropsInternal.AppearancesSmall.Appearance = appearance69;
            resources.ApplyResources(stateButtonTool122.SharedPropsInternal, A.TX.L(21397));
            stateButtonTool122.ForceApplyResources = A.TX.L(15281);
            stateButtonTool123.OptionSetKey = A.TX.L(5713);
            appearance70.Image = 76;
            stateButtonTool123.SharedPropsInternal.AppearancesSmall.Appearance = appearance70;
            resources.ApplyResources(stateButtonTool123.SharedPropsInternal, A.TX.L(21474));
            stateButtonTool123.ForceApplyResources = A.TX.L(15281);
            stateButtonTool124.OptionSetKey = A.TX.L(5713);
            appearance71.Image = 77;
            stateButtonTool124.SharedPropsInternal.AppearancesSmall.Appearance = appearance71;
            resources.ApplyResources(stateButtonTool124.SharedPropsInternal, A.TX.L(21551));
            stateButtonTool124.ForceApplyResources = A.TX.L(15281);
            stateButtonTool125.OptionSetKey = A.TX.L(5713);
            appearance72.Image = 78;
            stateButtonTool125.SharedPropsInternal.AppearancesSmall.Appearance = appearance72;
            resources.ApplyResources(stateButtonTool125.SharedPropsInternal, A.TX.L(21628));
            stateButtonTool125.ForceApplyResources = A.TX.L(15281);
            stateButtonTool126.OptionSetKey = A.TX.L(5713);
            appearance73.Image = 73;
            stateButtonTool126.SharedPropsInternal.AppearancesSmall.Appearance = appearance73;
            resources.ApplyResources(stateButtonTool126.SharedPropsInternal, A.TX.L(21705));
            stateButtonTool126.ForceApplyResources = A.TX.L(15281);
            stateButtonTool127.OptionSetKey = A.TX.L(5713);
            appearance74.Image = 74;
            stateButtonTool127.SharedPropsInternal.AppearancesSmall.Appearance = appearance74;
            resources.ApplyResources(stateButtonTool127.SharedPropsInternal, A.TX.L(21782));
            stateButtonTool127.ForceApplyResources = A.TX.L(15281);
            appearance75.Image = 79;
            buttonTool107.SharedPropsInternal.AppearancesSmall.Appearance = appearance75;
            resources.ApplyResources(buttonTool107.SharedPropsInternal, A.TX.L(21859));
            buttonTool107.ForceApplyResources = A.TX.L(15281);
            appearance76.Image = 80;
            buttonTool108.SharedPropsInternal.AppearancesSmall.Appearance = appearance76;
            resources.ApplyResources(buttonTool108.SharedPropsInternal, A.TX.L(21926));
            buttonTool108.ForceApplyResources = A.TX.L(15281);
            popupMenuTool30.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented;
            appearance77.Image = 67;
            popupMenuTool30.SharedPropsInternal.AppearancesSmall.Appearance = appearance77;
            resources.ApplyResources(popupMenuTool30.SharedPropsInternal, A.TX.L(21993));
            popupMenuTool30.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            stateButtonTool128,
            stateButtonTool129,
            stateButtonTool130,
            stateButtonTool131,
            stateButtonTool132});
            popupMenuTool30.ForceApplyResources = A.TX.L(15281);
            popupMenuTool31.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented;
            appearance78.Image = 73;
            popupMenuTool31.SharedPropsInternal.AppearancesSmall.Appearance = appearance78;
            resources.ApplyResources(popupMenuTool31.SharedPropsInternal, A.TX.L(22064));
            popupMenuTool31.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            stateButtonTool133,
            stateButtonTool134,
            stateButtonTool135,
            stateButtonTool136,
            stateButtonTool137,
            stateButtonTool138});
            popupMenuTool31.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool109.SharedPropsInternal, A.TX.L(22135));
            buttonTool109.ForceApplyResources = A.TX.L(15281);
            appearance79.Image = 81;
            buttonTool110.SharedPropsInternal.AppearancesSmall.Appearance = appearance79;
            resources.ApplyResources(buttonTool110.SharedPropsInternal, A.TX.L(22202));
            buttonTool110.ForceApplyResources = A.TX.L(15281);
            appearance80.Image = 82;
            buttonTool111.SharedPropsInternal.AppearancesSmall.Appearance = appearance80;
            resources.ApplyResources(buttonTool111.SharedPropsInternal, A.TX.L(22269));
            buttonTool111.ForceApplyResources = A.TX.L(15281);
            appearance81.Image = 24;
            stateButtonTool139.SharedPropsInternal.AppearancesSmall.Appearance = appearance81;
            appearance82.Image = 88;
            stateButtonTool140.SharedPropsInternal.AppearancesSmall.Appearance = appearance82;
            resources.ApplyResources(stateButtonTool140.SharedPropsInternal, A.TX.L(22336));
            stateButtonTool140.ForceApplyResources = A.TX.L(15281);
            appearance83.Image = 89;
            stateButtonTool141.SharedPropsInternal.AppearancesSmall.Appearance = appearance83;
            resources.ApplyResources(stateButtonTool141.SharedPropsInternal, A.TX.L(22413));
            stateButtonTool141.ForceApplyResources = A.TX.L(15281);
            stateButtonTool142.Checked = true;
            appearance84.Image = 90;
            stateButtonTool142.SharedPropsInternal.AppearancesSmall.Appearance = appearance84;
            resources.ApplyResources(stateButtonTool142.SharedPropsInternal, A.TX.L(22490));
            stateButtonTool142.ForceApplyResources = A.TX.L(15281);
            appearance85.Image = 91;
            stateButtonTool143.SharedPropsInternal.AppearancesSmall.Appearance = appearance85;
            resources.ApplyResources(stateButtonTool143.SharedPropsInternal, A.TX.L(22567));
            stateButtonTool143.ForceApplyResources = A.TX.L(15281);
            appearance86.Image = 92;
            stateButtonTool144.SharedPropsInternal.AppearancesSmall.Appearance = appearance86;
            resources.ApplyResources(stateButtonTool144.SharedPropsInternal, A.TX.L(22644));
            stateButtonTool144.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(comboBoxTool2.SharedPropsInternal, A.TX.L(22721));
            comboBoxTool2.ValueList = valueList1;
            comboBoxTool2.ForceApplyResources = A.TX.L(15281);
            appearance87.Image = resources.GetObject(A.TX.L(22788));
            buttonTool112.SharedPropsInternal.AppearancesSmall.Appearance = appearance87;
            resources.ApplyResources(buttonTool112.SharedPropsInternal, A.TX.L(22825));
            buttonTool112.SharedPropsInternal.Enabled = false;
            buttonTool112.ForceApplyResources = A.TX.L(15281);
            appearance88.Image = 93;
            stateButtonTool145.SharedPropsInternal.AppearancesSmall.Appearance = appearance88;
            resources.ApplyResources(stateButtonTool145.SharedPropsInternal, A.TX.L(22892));
            stateButtonTool145.ForceApplyResources = A.TX.L(15281);
            appearance89.Image = 94;
            stateButtonTool146.SharedPropsInternal.AppearancesSmall.Appearance = appearance89;
            resources.ApplyResources(stateButtonTool146.SharedPropsInternal, A.TX.L(22969));
            stateButtonTool146.ForceApplyResources = A.TX.L(15281);
            appearance90.Image = 95;
            stateButtonTool147.SharedPropsInternal.AppearancesSmall.Appearance = appearance90;
            resources.ApplyResources(stateButtonTool147.SharedPropsInternal, A.TX.L(23046));
            stateButtonTool147.ForceApplyResources = A.TX.L(15281);
            appearance91.Image = 96;
            buttonTool113.SharedPropsInternal.AppearancesSmall.Appearance = appearance91;
            resources.ApplyResources(buttonTool113.SharedPropsInternal, A.TX.L(23123));
            buttonTool113.ForceApplyResources = A.TX.L(15281);
            appearance92.Image = 97;
            stateButtonTool148.SharedPropsInternal.AppearancesSmall.Appearance = appearance92;
            resources.ApplyResources(stateButtonTool148.SharedPropsInternal, A.TX.L(23190));
            stateButtonTool148.ForceApplyResources = A.TX.L(15281);
            appearance93.Image = 99;
            buttonTool114.SharedPropsInternal.AppearancesSmall.Appearance = appearance93;
            resources.ApplyResources(buttonTool114.SharedPropsInternal, A.TX.L(23267));
            buttonTool114.ForceApplyResources = A.TX.L(15281);
            appearance94.Image = 100;
            buttonTool115.SharedPropsInternal.AppearancesSmall.Appearance = appearance94;
            resources.ApplyResources(buttonTool115.SharedPropsInternal, A.TX.L(23334));
            buttonTool115.ForceApplyResources = A.TX.L(15281);
            appearance95.Image = 101;
            buttonTool116.SharedPropsInternal.AppearancesSmall.Appearance = appearance95;
            resources.ApplyResources(buttonTool116.SharedPropsInternal, A.TX.L(23401));
            buttonTool116.ForceApplyResources = A.TX.L(15281);
            appearance96.Image = 98;
            buttonTool117.SharedPropsInternal.AppearancesSmall.Appearance = appearance96;
            resources.ApplyResources(buttonTool117.SharedPropsInternal, A.TX.L(23468));
            buttonTool117.ForceApplyResources = A.TX.L(15281);
            appearance97.Image = 102;
            stateButtonTool149.SharedPropsInternal.AppearancesSmall.Appearance = appearance97;
            resources.ApplyResources(stateButtonTool149.SharedPropsInternal, A.TX.L(23535));
            stateButtonTool149.ForceApplyResources = A.TX.L(15281);
            appearance98.Image = 103;
            stateButtonTool150.SharedPropsInternal.AppearancesSmall.Appearance = appearance98;
            resources.ApplyResources(stateButtonTool150.SharedPropsInternal, A.TX.L(23612));
            stateButtonTool150.ForceApplyResources = A.TX.L(15281);
            appearance99.Image = 104;
            stateButtonTool151.SharedPropsInternal.AppearancesSmall.Appearance = appearance99;
            resources.ApplyResources(stateButtonTool151.SharedPropsInternal, A.TX.L(23689));
            stateButtonTool151.ForceApplyResources = A.TX.L(15281);
            stateButtonTool152.Checked = true;
            appearance100.Image = 22;
            stateButtonTool152.SharedPropsInternal.AppearancesSmall.Appearance = appearance100;
            resources.ApplyResources(stateButtonTool152.SharedPropsInternal, A.TX.L(23766));
            stateButtonTool152.ForceApplyResources = A.TX.L(15281);
            appearance101.Image = 23;
            stateButtonTool153.SharedPropsInternal.AppearancesSmall.Appearance = appearance101;
            resources.ApplyResources(stateButtonTool153.SharedPropsInternal, A.TX.L(23843));
            stateButtonTool153.ForceApplyResources = A.TX.L(15281);
            appearance102.Image = 105;
            stateButtonTool154.SharedPropsInternal.AppearancesSmall.Appearance = appearance102;
            resources.ApplyResources(stateButtonTool154.SharedPropsInternal, A.TX.L(23920));
            stateButtonTool154.ForceApplyResources = A.TX.L(15281);
            appearance103.Image = 105;
            stateButtonTool155.SharedPropsInternal.AppearancesSmall.Appearance = appearance103;
            resources.ApplyResources(stateButtonTool155.SharedPropsInternal, A.TX.L(23997));
            stateButtonTool155.ForceApplyResources = A.TX.L(15281);
            appearance104.Image = 106;
            stateButtonTool156.SharedPropsInternal.AppearancesSmall.Appearance = appearance104;
            resources.ApplyResources(stateButtonTool156.SharedPropsInternal, A.TX.L(24074));
            stateButtonTool156.ForceApplyResources = A.TX.L(15281);
            appearance105.Image = 107;
            stateButtonTool157.SharedPropsInternal.AppearancesSmall.Appearance = appearance105;
            resources.ApplyResources(stateButtonTool157.SharedPropsInternal, A.TX.L(24151));
            stateButtonTool157.ForceApplyResources = A.TX.L(15281);
            appearance106.Image = 108;
            stateButtonTool158.SharedPropsInternal.AppearancesSmall.Appearance = appearance106;
            resources.ApplyResources(stateButtonTool158.SharedPropsInternal, A.TX.L(24228));
            stateButtonTool158.ForceApplyResources = A.TX.L(15281);
            appearance107.Image = 32;
            stateButtonTool159.SharedPropsInternal.AppearancesSmall.Appearance = appearance107;
            resources.ApplyResources(stateButtonTool159.SharedPropsInternal, A.TX.L(24305));
            stateButtonTool159.ForceApplyResources = A.TX.L(15281);
            appearance108.Image = 33;
            stateButtonTool160.SharedPropsInternal.AppearancesSmall.Appearance = appearance108;
            resources.ApplyResources(stateButtonTool160.SharedPropsInternal, A.TX.L(24382));
            stateButtonTool160.ForceApplyResources = A.TX.L(15281);
            appearance109.Image = 24;
            stateButtonTool161.SharedPropsInternal.AppearancesSmall.Appearance = appearance109;
            resources.ApplyResources(stateButtonTool161.SharedPropsInternal, A.TX.L(24459));
            stateButtonTool161.ForceApplyResources = A.TX.L(15281);
            appearance110.Image = 27;
            stateButtonTool162.SharedPropsInternal.AppearancesSmall.Appearance = appearance110;
            resources.ApplyResources(stateButtonTool162.SharedPropsInternal, A.TX.L(24536));
            stateButtonTool162.ForceApplyResources = A.TX.L(15281);
            appearance111.Image = 28;
            stateButtonTool163.SharedPropsInternal.AppearancesSmall.Appearance = appearance111;
            resources.ApplyResources(stateButtonTool163.SharedPropsInternal, A.TX.L(24613));
            stateButtonTool163.ForceApplyResources = A.TX.L(15281);
            appearance112.Image = 30;
            stateButtonTool164.SharedPropsInternal.AppearancesSmall.Appearance = appearance112;
            resources.ApplyResources(stateButtonTool164.SharedPropsInternal, A.TX.L(24690));
            stateButtonTool164.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool32.SharedPropsInternal, A.TX.L(24767));
            popupMenuTool34.InstanceProps.IsFirstInGroup = true;
            popupMenuTool36.InstanceProps.IsFirstInGroup = true;
            popupMenuTool37.InstanceProps.IsFirstInGroup = true;
            popupMenuTool32.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            popupMenuTool33,
            popupMenuTool34,
            popupMenuTool35,
            popupMenuTool36,
            popupMenuTool37});
            popupMenuTool32.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool38.SharedPropsInternal, A.TX.L(24838));
            popupMenuTool38.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            popupMenuTool39,
            popupMenuTool40});
            popupMenuTool38.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool41.SharedPropsInternal, A.TX.L(24909));
            popupMenuTool41.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool42.SharedPropsInternal, A.TX.L(24980));
            popupMenuTool42.SharedPropsInternal.Enabled = false;
            popupMenuTool42.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool43.SharedPropsInternal, A.TX.L(25051));
            popupMenuTool43.SharedPropsInternal.Enabled = false;
            popupMenuTool43.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool44.SharedPropsInternal, A.TX.L(25122));
            popupMenuTool44.SharedPropsInternal.Enabled = false;
            popupMenuTool44.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool45.SharedPropsInternal, A.TX.L(25193));
            popupMenuTool45.SharedPropsInternal.Enabled = false;
            popupMenuTool45.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool46.SharedPropsInternal, A.TX.L(25264));
            popupMenuTool46.SharedPropsInternal.Enabled = false;
            popupMenuTool46.ForceApplyResources = A.TX.L(15281);
            appearance113.Image = 111;
            buttonTool118.SharedPropsInternal.AppearancesSmall.Appearance = appearance113;
            resources.ApplyResources(buttonTool118.SharedPropsInternal, A.TX.L(25335));
            buttonTool118.ForceApplyResources = A.TX.L(15281);
            appearance114.Image = 109;
            buttonTool119.SharedPropsInternal.AppearancesSmall.Appearance = appearance114;
            resources.ApplyResources(buttonTool119.SharedPropsInternal, A.TX.L(25402));
            buttonTool119.ForceApplyResources = A.TX.L(15281);
            appearance115.Image = 110;
            buttonTool120.SharedPropsInternal.AppearancesSmall.Appearance = appearance115;
            resources.ApplyResources(buttonTool120.SharedPropsInternal, A.TX.L(25469));
            buttonTool120.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool121.SharedPropsInternal, A.TX.L(25536));
            buttonTool121.SharedPropsInternal.Enabled = false;
            buttonTool121.ForceApplyResources = A.TX.L(15281);
            appearance116.Image = 114;
            buttonTool122.SharedPropsInternal.AppearancesSmall.Appearance = appearance116;
            resources.ApplyResources(buttonTool122.SharedPropsInternal, A.TX.L(25603));
            buttonTool122.ForceApplyResources = A.TX.L(15281);
            appearance117.Image = 115;
            buttonTool123.SharedPropsInternal.AppearancesSmall.Appearance = appearance117;
            resources.ApplyResources(buttonTool123.SharedPropsInternal, A.TX.L(25670));
            buttonTool123.ForceApplyResources = A.TX.L(15281);
            appearance118.Image = 116;
            buttonTool124.SharedPropsInternal.AppearancesSmall.Appearance = appearance118;
            resources.ApplyResources(buttonTool124.SharedPropsInternal, A.TX.L(25737));
            buttonTool124.ForceApplyResources = A.TX.L(15281);
            appearance119.Image = 113;
            buttonTool125.SharedPropsInternal.AppearancesSmall.Appearance = appearance119;
            resources.ApplyResources(buttonTool125.SharedPropsInternal, A.TX.L(25804));
            buttonTool125.ForceApplyResources = A.TX.L(15281);
            appearance120.Image = 117;
            buttonTool126.SharedPropsInternal.AppearancesSmall.Appearance = appearance120;
            resources.ApplyResources(buttonTool126.SharedPropsInternal, A.TX.L(25871));
            buttonTool126.ForceApplyResources = A.TX.L(15281);
            appearance121.Image = 112;
            buttonTool127.SharedPropsInternal.AppearancesSmall.Appearance = appearance121;
            resources.ApplyResources(buttonTool127.SharedPropsInternal, A.TX.L(25938));
            buttonTool127.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool128.SharedPropsInternal, A.TX.L(26005));
            buttonTool128.ForceApplyResources = A.TX.L(15281);
            appearance122.Image = 118;
            buttonTool129.SharedPropsInternal.AppearancesSmall.Appearance = appearance122;
            resources.ApplyResources(buttonTool129.SharedPropsInternal, A.TX.L(26072));
            buttonTool129.SharedPropsInternal.Enabled = false;
            buttonTool129.ForceApplyResources = A.TX.L(15281);
            popupMenuTool47.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented;
            appearance123.Image = 17;
            popupMenuTool47.SharedPropsInternal.AppearancesSmall.Appearance = appearance123;
            resources.ApplyResources(popupMenuTool47.SharedPropsInternal, A.TX.L(26139));
            popupMenuTool47.ForceApplyResources = A.TX.L(15281);
            appearance124.Image = 120;
            buttonTool130.SharedPropsInternal.AppearancesSmall.Appearance = appearance124;
            resources.ApplyResources(buttonTool130.SharedPropsInternal, A.TX.L(26210));
            buttonTool130.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool48.SharedPropsInternal, A.TX.L(26277));
            popupMenuTool48.SharedPropsInternal.Enabled = false;
            popupMenuTool48.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool49.SharedPropsInternal, A.TX.L(26348));
            popupMenuTool49.SharedPropsInternal.Enabled = false;
            popupMenuTool49.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool50.SharedPropsInternal, A.TX.L(26419));
            popupMenuTool50.ForceApplyResources = A.TX.L(15281);
            stateButtonTool165.Checked = true;
            stateButtonTool165.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark;
            resources.ApplyResources(stateButtonTool165.SharedPropsInternal, A.TX.L(26490));
            stateButtonTool165.ForceApplyResources = A.TX.L(15281);
            appearance125.Image = 121;
            stateButtonTool166.SharedPropsInternal.AppearancesSmall.Appearance = appearance125;
            resources.ApplyResources(stateButtonTool166.SharedPropsInternal, A.TX.L(26567));
            stateButtonTool166.ForceApplyResources = A.TX.L(15281);
            stateButtonTool167.Checked = true;
            appearance126.Image = 122;
            stateButtonTool167.SharedPropsInternal.AppearancesSmall.Appearance = appearance126;
            resources.ApplyResources(stateButtonTool167.SharedPropsInternal, A.TX.L(26644));
            stateButtonTool167.ForceApplyResources = A.TX.L(15281);
            appearance127.Image = 123;
            stateButtonTool168.SharedPropsInternal.AppearancesSmall.Appearance = appearance127;
            resources.ApplyResources(stateButtonTool168.SharedPropsInternal, A.TX.L(26721));
            stateButtonTool168.ForceApplyResources = A.TX.L(15281);
            appearance128.Image = 124;
            stateButtonTool169.SharedPropsInternal.AppearancesSmall.Appearance = appearance128;
            resources.ApplyResources(stateButtonTool169.SharedPropsInternal, A.TX.L(26798));
            stateButtonTool169.ForceApplyResources = A.TX.L(15281);
            appearance129.Image = 125;
            stateButtonTool170.SharedPropsInternal.AppearancesSmall.Appearance = appearance129;
            resources.ApplyResources(stateButtonTool170.SharedPropsInternal, A.TX.L(26875));
            stateButtonTool170.ForceApplyResources = A.TX.L(15281);
            stateButtonTool171.Checked = true;
            appearance130.Image = 52;
            stateButtonTool171.SharedPropsInternal.AppearancesSmall.Appearance = appearance130;
            resources.ApplyResources(stateButtonTool171.SharedPropsInternal, A.TX.L(26952));
            stateButtonTool171.ForceApplyResources = A.TX.L(15281);
            appearance131.Image = 126;
            stateButtonTool172.SharedPropsInternal.AppearancesSmall.Appearance = appearance131;
            resources.ApplyResources(stateButtonTool172.SharedPropsInternal, A.TX.L(27029));
            stateButtonTool172.ForceApplyResources = A.TX.L(15281);
            popupMenuTool51.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented;
            appearance132.Image = 52;
            popupMenuTool51.SharedPropsInternal.AppearancesSmall.Appearance = appearance132;
            resources.ApplyResources(popupMenuTool51.SharedPropsInternal, A.TX.L(27106));
            stateButtonTool173.Checked = true;
            popupMenuTool51.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            stateButtonTool173,
            stateButtonTool174});
            popupMenuTool51.ForceApplyResources = A.TX.L(15281);
            stateButtonTool175.Checked = true;
            appearance133.Image = 127;
            stateButtonTool175.SharedPropsInternal.AppearancesSmall.Appearance = appearance133;
            resources.ApplyResources(stateButtonTool175.SharedPropsInternal, A.TX.L(27177));
            stateButtonTool175.ForceApplyResources = A.TX.L(15281);
            stateButtonTool176.OptionSetKey = A.TX.L(5521);
            appearance134.Image = 68;
            stateButtonTool176.SharedPropsInternal.AppearancesSmall.Appearance = appearance134;
            resources.ApplyResources(stateButtonTool176.SharedPropsInternal, A.TX.L(27254));
            stateButtonTool176.ForceApplyResources = A.TX.L(15281);
            stateButtonTool177.OptionSetKey = A.TX.L(5521);
            appearance135.Image = 128;
            stateButtonTool177.SharedPropsInternal.AppearancesSmall.Appearance = appearance135;
            resources.ApplyResources(stateButtonTool177.SharedPropsInternal, A.TX.L(27331));
            stateButtonTool177.ForceApplyResources = A.TX.L(15281);
            appearance136.Image = 129;
            stateButtonTool178.SharedPropsInternal.AppearancesSmall.Appearance = appearance136;
            resources.ApplyResources(stateButtonTool178.SharedPropsInternal, A.TX.L(27408));
            stateButtonTool178.ForceApplyResources = A.TX.L(15281);
            appearance137.Image = 130;
            stateButtonTool179.SharedPropsInternal.AppearancesSmall.Appearance = appearance137;
            resources.ApplyResources(stateButtonTool179.SharedPropsInternal, A.TX.L(27485));
            stateButtonTool179.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool52.SharedPropsInternal, A.TX.L(27562));
            popupMenuTool52.SharedPropsInternal.Enabled = false;
            popupMenuTool52.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool131.SharedPropsInternal, A.TX.L(27633));
            buttonTool131.ForceApplyResources = A.TX.L(15281);
            appearance138.Image = 132;
            stateButtonTool180.SharedPropsInternal.AppearancesSmall.Appearance = appearance138;
            resources.ApplyResources(stateButtonTool180.SharedPropsInternal, A.TX.L(27700));
            stateButtonTool180.ForceApplyResources = A.TX.L(15281);
            appearance139.Image = 131;
            stateButtonTool181.SharedPropsInternal.AppearancesSmall.Appearance = appearance139;
            resources.ApplyResources(stateButtonTool181.SharedPropsInternal, A.TX.L(27777));
            stateButtonTool181.ForceApplyResources = A.TX.L(15281);
            appearance140.Image = 133;
            buttonTool132.SharedPropsInternal.AppearancesSmall.Appearance = appearance140;
            resources.ApplyResources(buttonTool132.SharedPropsInternal, A.TX.L(27854));
            buttonTool132.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F2;
            buttonTool132.ForceApplyResources = A.TX.L(15281);
            appearance141.Image = 134;
            stateButtonTool182.SharedPropsInternal.AppearancesSmall.Appearance = appearance141;
            resources.ApplyResources(stateButtonTool182.SharedPropsInternal, A.TX.L(27921));
            stateButtonTool182.ForceApplyResources = A.TX.L(15281);
            appearance142.Image = 8;
            buttonTool133.SharedPropsInternal.AppearancesSmall.Appearance = appearance142;
            resources.ApplyResources(buttonTool133.SharedPropsInternal, A.TX.L(27998));
            buttonTool133.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars;
            buttonTool133.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool134.SharedPropsInternal, A.TX.L(28065));
            buttonTool134.ForceApplyResources = A.TX.L(15281);
            appearance143.Image = 137;
            buttonTool135.SharedPropsInternal.AppearancesSmall.Appearance = appearance143;
            resources.ApplyResources(buttonTool135.SharedPropsInternal, A.TX.L(28132));
            buttonTool135.ForceApplyResources = A.TX.L(15281);
            appearance144.Image = 136;
            buttonTool136.SharedPropsInternal.AppearancesSmall.Appearance = appearance144;
            resources.ApplyResources(buttonTool136.SharedPropsInternal, A.TX.L(28199));
            buttonTool136.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(buttonTool137.SharedPropsInternal, A.TX.L(28266));
            buttonTool137.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool53.SharedPropsInternal, A.TX.L(28333));
            popupMenuTool53.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            popupMenuTool54,
            popupMenuTool55});
            popupMenuTool53.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(stateButtonTool183.SharedPropsInternal, A.TX.L(28404));
            stateButtonTool183.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(stateButtonTool184.SharedPropsInternal, A.TX.L(28481));
            stateButtonTool184.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText;
            stateButtonTool184.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(stateButtonTool185.SharedPropsInternal, A.TX.L(28558));
            stateButtonTool185.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool56.SharedPropsInternal, A.TX.L(28635));
            popupMenuTool56.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            stateButtonTool186,
            stateButtonTool187,
            stateButtonTool188});
            popupMenuTool56.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(popupMenuTool57.SharedPropsInternal, A.TX.L(28706));
            popupMenuTool57.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            stateButtonTool189,
            stateButtonTool190,
            stateButtonTool191});
            popupMenuTool57.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(stateButtonTool192.SharedPropsInternal, A.TX.L(28777));
            stateButtonTool192.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(stateButtonTool193.SharedPropsInternal, A.TX.L(28854));
            stateButtonTool193.ForceApplyResources = A.TX.L(15281);
            resources.ApplyResources(stateButtonTool194.SharedPropsInternal, A.TX.L(28931));
            stateButtonTool194.ForceApplyResources = A.TX.L(15281);
            this.MainToolbarsManager.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            popupMenuTool15,
            buttonTool54,
            buttonTool55,
            buttonTool56,
            buttonTool57,
            buttonTool58,
            buttonTool59,
            buttonTool60,
            popupMenuTool17,
            buttonTool65,
            buttonTool66,
            buttonTool67,
            buttonTool68,
            listTool2,
            buttonTool69,
            popupMenuTool18,
            stateButtonTool68,
            popupMenuTool20,
            stateButtonTool69,
            stateButtonTool70,
            stateButtonTool71,
            stateButtonTool72,
            popupMenuTool21,
            stateButtonTool79,
            stateButtonTool80,
            stateButtonTool81,
            stateButtonTool82,
            stateButtonTool83,
            popupMenuTool22,
            stateButtonTool88,
            stateButtonTool89,
            stateButtonTool90,
            stateButtonTool91,
            stateButtonTool92,
            stateButtonTool93,
            stateButtonTool94,
            stateButtonTool95,
            stateButtonTool96,
            stateButtonTool97,
            stateButtonTool98,
            stateButtonTool99,
            stateButtonTool100,
            stateButtonTool101,
            stateButtonTool102,
            stateButtonTool103,
            stateButtonTool104,
            stateButtonTool105,
            stateButtonTool106,
            stateButtonTool107,
            stateButtonTool108,
            stateButtonTool109,
            stateButtonTool110,
            stateButtonTool111,
            stateButtonTool112,
            stateButtonTool113,
            stateButtonTool114,
            buttonTool71,
            buttonTool72,
            buttonTool73,
            buttonTool74,
            buttonTool75,
            popupMenuTool23,
            buttonTool80,
            buttonTool81,
            popupMenuTool24,
            popupMenuTool25,
            stateButtonTool117,
            buttonTool92,
            buttonTool93,
            buttonTool94,
            buttonTool95,
            mdiWindowListTool2,
            popupMenuTool27,
            buttonTool101,
            buttonTool102,
            buttonTool103,
            buttonTool104,
            buttonTool105,
            buttonTool106,
            popupControlContainerTool5,
            popupControlContainerTool6,
            stateButtonTool118,
            stateButtonTool119,
            stateButtonTool120,
            stateButtonTool121,
            stateButtonTool122,
            stateButtonTool123,
            stateButtonTool124,
            stateButtonTool125,
            stateButtonTool126,
            stateButtonTool127,
            buttonTool107,
            buttonTool108,
            popupMenuTool30,
            popupMenuTool31,
            buttonTool109,
            buttonTool110,
            buttonTool111,
            stateButtonTool139,
            stateButtonTool140,
            stateButtonTool141,
            stateButtonTool142,
            stateButtonTool143,
            stateButtonTool144,
            comboBoxTool2,
            buttonTool112,
            stateButtonTool145,
            stateButtonTool146,
            stateButtonTool147,
            buttonTool113,
            stateButtonTool148,
            buttonTool114,
            buttonTool115,
            buttonTool116,
            buttonTool117,
            stateButtonTool149,
            stateButtonTool150,
            stateButtonTool151,
            stateButtonTool152,
            stateButtonTool153,
            stateButtonTool154,
            stateButtonTool155,
            stateButtonTool156,
            stateButtonTool157,
            stateButtonTool158,
            stateButtonTool159,
            stateButtonTool160,
            stateButtonTool161,
            stateButtonTool162,
            stateButtonTool163,
            stateButtonTool164,
            popupMenuTool32,
            popupMenuTool38,
            popupMenuTool41,
            popupMenuTool42,
            popupMenuTool43,
            popupMenuTool44,
            popupMenuTool45,
            popupMenuTool46,
            buttonTool118,
            buttonTool119,
            buttonTool120,
            buttonTool121,
            buttonTool122,
            buttonTool123,
            buttonTool124,
            buttonTool125,
            buttonTool126,
            buttonTool127,
            buttonTool128,
            buttonTool129,
            popupMenuTool47,
            buttonTool130,
            popupMenuTool48,
            popupMenuTool49,
            popupMenuTool50,
            stateButtonTool165,
            stateButtonTool166,
            stateButtonTool167,
            stateButtonTool168,
            stateButtonTool169,
            stateButtonTool170,
            stateButtonTool171,
            stateButtonTool172,
            popupMenuTool51,
            stateButtonTool175,
            stateButtonTool176,
            stateButtonTool177,
            stateButtonTool178,
            stateButtonTool179,
            popupMenuTool52,
            buttonTool131,
            stateButtonTool180,
            stateButtonTool181,
            buttonTool132,
            stateButtonTool182,
            buttonTool133,
            buttonTool134,
            buttonTool135,
            buttonTool136,
            buttonTool137,
            popupMenuTool53,
            stateButtonTool183,
            stateButtonTool184,
            stateButtonTool185,
            popupMenuTool56,
            popupMenuTool57,
            stateButtonTool192,
            stateButtonTool193,
            stateButtonTool194});
            this.MainToolbarsManager.BeforeToolbarListDropdown += new Infragistics.Win.UltraWinToolbars.BeforeToolbarListDropdownEventHandler(this.MainToolbarsManager_BeforeToolbarListDropdown);
            this.MainToolbarsManager.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.MainToolbarsManager_ToolClick);
            this.MainToolbarsManager.ToolDoubleClick += new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.MainToolbarsManager_ToolDoubleClick);
            this.MainToolbarsManager.ToolValueChanged += new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.MainToolbarsManager_ToolValueChanged);
            // 
            // LargeImageList
            // 
            this.LargeImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth16Bit;
            resources.ApplyResources(this.LargeImageList, A.TX.L(29008));
            this.LargeImageList.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // MessagesList
            // 
            this.MessagesList.HideSelection = false;
            resources.ApplyResources(this.MessagesList, A.TX.L(29045));
            this.MessagesList.Name = A.TX.L(29045);
            this.MessagesList.UseCompatibleStateImageBehavior = false;
            // 
            // ultraStatusBar1
            // 
            resources.ApplyResources(this.ultraStatusBar1, A.TX.L(6017));
            this.ultraStatusBar1.Name = A.TX.L(6017);
            this.ultraStatusBar1.ShowToolTips = false;
            // 
            // _MDIParent_Toolbars_Dock_Area_Left
            // 
            this._MDIParent_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._MDIParent_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control;
            this._MDIParent_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
            this._MDIParent_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this._MDIParent_Toolbars_Dock_Area_Left, A.TX.L(29076));
            this._MDIParent_Toolbars_Dock_Area_Left.Name = A.TX.L(29076);
            this._MDIParent_Toolbars_Dock_Area_Left.ToolbarsManager = this.MainToolbarsManager;
            // 
            // _MDIParent_Toolbars_Dock_Area_Right
            // 
            this._MDIParent_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._MDIParent_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control;
            this._MDIParent_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
            this._MDIParent_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this._MDIParent_Toolbars_Dock_Area_Right, A.TX.L(29149));
            this._MDIParent_Toolbars_Dock_Area_Right.Name = A.TX.L(29149);
            this._MDIParent_Toolbars_Dock_Area_Right.ToolbarsManager = this.MainToolbarsManager;
            // 
            // _MDIParent_Toolbars_Dock_Area_Top
            // 
            this._MDIParent_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._MDIParent_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control;
            this._MDIParent_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
            this._MDIParent_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this._MDIParent_Toolbars_Dock_Area_Top, A.TX.L(29224));
            this._MDIParent_Toolbars_Dock_Area_Top.Name = A.TX.L(29224);
            this._MDIParent_Toolbars_Dock_Area_Top.ToolbarsManager = this.MainToolbarsManager;
            // 
            // _MDIParent_Toolbars_Dock_Area_Bottom
            // 
            this._MDIParent_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._MDIParent_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control;
            this._MDIParent_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
            this._MDIParent_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this._MDIParent_Toolbars_Dock_Area_Bottom, A.TX.L(29295));
            this._MDIParent_Toolbars_Dock_Area_Bottom.Name = A.TX.L(29295);
            this._MDIParent_Toolbars_Dock_Area_Bottom.ToolbarsManager = this.MainToolbarsManager;
            // 
            // ultraTabbedMdiManager1
            // 
            this.ultraTabbedMdiManager1.MdiParent = this;
            // 
            // ultraDockManager1
            // 
            dockAreaPane1.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup;
            dockAreaPane1.DefaultPaneSettings.AllowClose = Infragistics.Win.DefaultableBoolean.False;
            dockableControlPane1.Control = this.Catalog;
            dockableControlPane1.FlyoutSize = new System.Drawing.Size(195, -1);
            dockableControlPane1.Key = A.TX.L(29372);
            dockableControlPane1.OriginalControlBounds = new System.Drawing.Rectangle(600, 232, 121, 97);
            appearance145.Image = 0;
            dockableControlPane1.Settings.Appearance = appearance145;
            dockableControlPane1.Size = new System.Drawing.Size(177, 455);
            resources.ApplyResources(dockableControlPane1, A.TX.L(29401));
            dockAreaPane1.Panes.AddRange(new Infragistics.Win.UltraWinDock.DockablePaneBase[] {
            dockableControlPane1});
            dockAreaPane1.Size = new System.Drawing.Size(239, 194);
            this.ultraDockManager1.DockAreas.AddRange(new Infragistics.Win.UltraWinDock.DockAreaPane[] {
            dockAreaPane1});
            this.ultraDockManager1.HostControl = this;
            this.ultraDockManager1.ImageList = this.imageListForAutoHideControl;
            this.ultraDockManager1.ShowCloseButton = false;
            // 
            // imageListForAutoHideControl
            // 
            this.imageListForAutoHideControl.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject(A.TX.L(29442))));
            this.imageListForAutoHideControl.TransparentColor = System.Drawing.Color.Magenta;
            this.imageListForAutoHideControl.Images.SetKeyName(0, @"");
            this.imageListForAutoHideControl.Images.SetKeyName(1, @"");
            // 
            // _1DockableWindowSplitterHost0Unpinned
            // 
            resources.ApplyResources(this._1DockableWindowSplitterHost0Unpinned, A.TX.L(29493));
            this._1DockableWindowSplitterHost0Unpinned.Name = A.TX.L(29493);
            this._1DockableWindowSplitterHost0Unpinned.Owner = this.ultraDockManager1;
            // 
            // _0DockableWindowSplitterHost0Unpinned
            // 
            resources.ApplyResources(this._0DockableWindowSplitterHost0Unpinned, A.TX.L(29556));
            this._0DockableWindowSplitterHost0Unpinned.Name = A.TX.L(29556);
            this._0DockableWindowSplitterHost0Unpinned.Owner = this.ultraDockManager1;
            // 
            // _2DockableWindowSplitterHost0Unpinned
            // 
            resources.ApplyResources(this._2DockableWindowSplitterHost0Unpinned, A.TX.L(29621));
            this._2DockableWindowSplitterHost0Unpinned.Name = A.TX.L(29621);
            this._2DockableWindowSplitterHost0Unpinned.Owner = this.ultraDockManager1;
            // 
            // _3DockableWindowSplitterHost0Unpinned
            // 
            resources.ApplyResources(this._3DockableWindowSplitterHost0Unpinned, A.TX.L(29682));
            this._3DockableWindowSplitterHost0Unpinned.Name = A.TX.L(29682);
            this._3DockableWindowSplitterHost0Unpinned.Owner = this.ultraDockManager1;
            // 
            // _0DockableWindowSplitterHost0AutoHideControl
            // 
            resources.ApplyResources(this._0DockableWindowSplitterHost0AutoHideControl, A.TX.L(29749));
            this._0DockableWindowSplitterHost0AutoHideControl.Name = A.TX.L(29749);
            this._0DockableWindowSplitterHost0AutoHideControl.Owner = this.ultraDockManager1;
            // 
            // _0DockableWindowSplitterHost0Container
            // 
            this._0DockableWindowSplitterHost0Container.Controls.Add(this.Catalog);
            resources.ApplyResources(this._0DockableWindowSplitterHost0Container, A.TX.L(29804));
            this._0DockableWindowSplitterHost0Container.Name = A.TX.L(29804);
            this._0DockableWindowSplitterHost0Container.Owner = this.ultraDockManager1;
            // 
            // _0DockableWindowSplitterHost0
            // 
            this._0DockableWindowSplitterHost0.Controls.Add(this._0DockableWindowSplitterHost0Container);
            resources.ApplyResources(this._0DockableWindowSplitterHost0, A.TX.L(29835));
            this._0DockableWindowSplitterHost0.Name = A.TX.L(29835);
            this._0DockableWindowSplitterHost0.Owner = this.ultraDockManager1;
            // 
            // MDIParent
            // 
            resources.ApplyResources(this, A.TX.L(697));
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this._0DockableWindowSplitterHost0AutoHideControl);
            this.Controls.Add(this.SetGeoGroupBox);
            this.Controls.Add(this.GetGeoGroupBox);
            this.Controls.Add(this._0DockableWindowSplitterHost0);
            this.Controls.Add(this._2DockableWindowSplitterHost0Unpinned);
            this.Controls.Add(this._3DockableWindowSplitterHost0Unpinned);
            this.Controls.Add(this._1DockableWindowSplitterHost0Unpinned);
            this.Controls.Add(this._0DockableWindowSplitterHost0Unpinned);
            this.Controls.Add(this._MDIParent_Toolbars_Dock_Area_Left);
            this.Controls.Add(this._MDIParent_Toolbars_Dock_Area_Right);
            this.Controls.Add(this._MDIParent_Toolbars_Dock_Area_Bottom);
            this.Controls.Add(this.ultraStatusBar1);
            this.Controls.Add(this._MDIParent_Toolbars_Dock_Area_Top);
            this.IsMdiContainer = true;
            this.KeyPreview = true;
            this.Name = A.TX.L(29870);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.MDIParent_Closing);
            this.Closed += new System.EventHandler(this.MDIParent_Closed);
            this.Load += new System.EventHandler(this.MDIParent_Load);
            this.MdiChildActivate += new System.EventHandler(this.MDIParent_MdiChildActivate);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.SimpleTestForm_KeyDown);
            this.Layout += new System.Windows.Forms.LayoutEventHandler(this.MDIParent_Layout);
            ((System.ComponentModel.ISupportInitialize)(this.Catalog)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.GetGeoGroupBox)).EndInit();
            this.GetGeoGroupBox.ResumeLayout(false);
            this.GetGeoGroupBox.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.SetGeoGroupBox)).EndInit();
            this.SetGeoGroupBox.ResumeLayout(false);
            this.SetGeoGroupBox.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.MainToolbarsManager)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraStatusBar1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTabbedMdiManager1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraDockManager1)).EndInit();
            this._0DockableWindowSplitterHost0Container.ResumeLayout(false);
            this._0DockableWindowSplitterHost0.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #region Designer Fields

        private Catalog Catalog;
        private UltraGroupBox GetGeoGroupBox;
        private TextBox GetGeoText;
        private ListBox GetGeoListBox;
        private UltraGroupBox SetGeoGroupBox;
        private TextBox SetGeoText;
        private ListBox SetGeoListBox;
        private ImageList DeviceImageList;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsManager MainToolbarsManager;
        private ImageList LargeImageList;
        private ListView MessagesList;
        private Infragistics.Win.UltraWinStatusBar.UltraStatusBar ultraStatusBar1;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _MDIParent_Toolbars_Dock_Area_Left;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _MDIParent_Toolbars_Dock_Area_Right;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _MDIParent_Toolbars_Dock_Area_Top;
        private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _MDIParent_Toolbars_Dock_Area_Bottom;
        private Infragistics.Win.UltraWinTabbedMdi.UltraTabbedMdiManager ultraTabbedMdiManager1;
        private Infragistics.Win.UltraWinDock.UltraDockManager ultraDockManager1;
        private ImageList imageListForAutoHideControl;
        private Infragistics.Win.UltraWinDock.UnpinnedTabArea _1DockableWindowSplitterHost0Unpinned;
        private Infragistics.Win.UltraWinDock.UnpinnedTabArea _0DockableWindowSplitterHost0Unpinned;
        private Infragistics.Win.UltraWinDock.UnpinnedTabArea _2DockableWindowSplitterHost0Unpinned;
        private Infragistics.Win.UltraWinDock.UnpinnedTabArea _3DockableWindowSplitterHost0Unpinned;
        private Infragistics.Win.UltraWinDock.AutoHideControl _0DockableWindowSplitterHost0AutoHideControl;
        private Infragistics.Win.UltraWinDock.DockableWindow _0DockableWindowSplitterHost0Container;
        private Infragistics.Win.UltraWinDock.WindowDockingArea _0DockableWindowSplitterHost0;

        #endregion Designer Fields
    }
}
