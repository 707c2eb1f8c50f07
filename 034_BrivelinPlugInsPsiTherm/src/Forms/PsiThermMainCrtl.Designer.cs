using System;
using System.Windows.Forms;

namespace Brivelin.PlugIns.PsiTherm.Forms
{
    public partial class PsiThermMainCrtl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Builds the whole panel tree. Every container is suspended and every ISupportInitialize
        /// control is put in BeginInit before any property is set, and EndInit and ResumeLayout
        /// come only at the end, so layout and init-time events do not run against half-configured
        /// children. Keep new controls inside that bracket.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PsiThermMainCrtl));
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance20 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance21 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance22 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance23 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
            Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem5 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem6 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem7 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance27 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance28 = new Infragistics.Win.Appearance();
            Infragistics.Win.ValueListItem valueListItem8 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem9 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem10 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.Appearance appearance29 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance30 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance31 = new Infragistics.Win.Appearance();
            Infragistics.Win.ValueListItem valueListItem11 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem12 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.Appearance appearance32 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance33 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance34 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance35 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance36 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance37 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance38 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance39 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance40 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance41 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance42 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance43 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance44 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance45 = new Infragistics.Win.Appearance();
            Infragistics.Win.ValueListItem valueListItem13 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem14 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem15 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.Appearance appearance46 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance47 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance48 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance49 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance50 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance51 = new Infragistics.Win.Appearance();
            Infragistics.Win.ValueListItem valueListItem16 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem17 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem18 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem19 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.Appearance appearance52 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance53 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance54 = new Infragistics.Win.Appearance();
            this.ultraPanel1 = new Infragistics.Win.Misc.UltraPanel();
            this.button1 = new System.Windows.Forms.Button();
            this.ultraExpandableGroupBox1 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel1 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraLabel1 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor1 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.checkBox1 = new System.Windows.Forms.CheckBox();
            this.numericEditor2 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraGroupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraLabel2 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraOptionSet1 = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.ultraCheckEditor1 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraButton1 = new Infragistics.Win.Misc.UltraButton();
            this.ultraButton2 = new Infragistics.Win.Misc.UltraButton();
            this.ultraLabel3 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraExpandableGroupBox2 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel2 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraButton3 = new Infragistics.Win.Misc.UltraButton();
            this.ultraGroupBox2 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraButton4 = new Infragistics.Win.Misc.UltraButton();
            this.ultraLabel4 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraButton5 = new Infragistics.Win.Misc.UltraButton();
            this.ultraButton6 = new Infragistics.Win.Misc.UltraButton();
            this.ultraButton7 = new Infragistics.Win.Misc.UltraButton();
            this.ultraExpandableGroupBox3 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel3 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraGroupBox3 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraLabel5 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor3 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel6 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel7 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor4 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraGroupBox4 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraLabel8 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor5 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraGroupBox5 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraCheckEditor2 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraLabel9 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel10 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor6 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel11 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel12 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor7 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraGroupBox6 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraLabel13 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor8 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel14 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor9 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel15 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor10 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel16 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraCheckEditor3 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraExpandableGroupBox4 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel4 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraButton8 = new Infragistics.Win.Misc.UltraButton();
            this.ultraExpandableGroupBox5 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel5 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.numericEditor11 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel17 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor12 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel18 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraCheckEditor4 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraTrackBar1 = new Infragistics.Win.UltraWinEditors.UltraTrackBar();
            this.ultraCheckEditor5 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.numericEditor13 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraCheckEditor6 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraLabel19 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel20 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraExpandableGroupBox6 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel6 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraCheckEditor7 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor8 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor9 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor10 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraButton9 = new Infragistics.Win.Misc.UltraButton();
            this.ultraCheckEditor11 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraButton10 = new Infragistics.Win.Misc.UltraButton();
            this.ultraCheckEditor12 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor13 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraLabel21 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor14 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel22 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel23 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraTrackBar2 = new Infragistics.Win.UltraWinEditors.UltraTrackBar();
            this.ultraLabel24 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraComboEditor1 = new Infragistics.Win.UltraWinEditors.UltraComboEditor();
            this.ultraCheckEditor14 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor15 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor16 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor17 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor18 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraExpandableGroupBox7 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel7 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraGroupBox7 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraButton11 = new Infragistics.Win.Misc.UltraButton();
            this.ultraLabel25 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor15 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel26 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraOptionSet2 = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.ultraButton12 = new Infragistics.Win.Misc.UltraButton();
            this.ultraGroupBox8 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraCheckEditor19 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraLabel27 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraOptionSet3 = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.ultraExpandableGroupBox8 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel8 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraButton13 = new Infragistics.Win.Misc.UltraButton();
            this.ultraButton14 = new Infragistics.Win.Misc.UltraButton();
            this.ultraLabel28 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor16 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel29 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel30 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor17 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel31 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraTextEditor1 = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.ultraLabel32 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor18 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel33 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel34 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor19 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel35 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraButton15 = new Infragistics.Win.Misc.UltraButton();
            this.numericEditor20 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel36 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraRadioButton1 = new Infragistics.Win.UltraWinEditors.UltraRadioButton();
            this.ultraRadioButtonGroupManager1 = new Infragistics.Win.UltraWinEditors.UltraRadioButtonGroupManager(this.components);
            this.ultraRadioButton2 = new Infragistics.Win.UltraWinEditors.UltraRadioButton();
            this.ultraRadioButton3 = new Infragistics.Win.UltraWinEditors.UltraRadioButton();
            this.ultraExpandableGroupBox9 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel9 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraTextEditor2 = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.ultraTextEditor3 = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.ultraTextEditor4 = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.ultraTextEditor5 = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.ultraExpandableGroupBox10 = new Infragistics.Win.Misc.UltraExpandableGroupBox();
            this.ultraExpandableGroupBoxPanel10 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraTextEditor6 = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.ultraTextEditor7 = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.ultraLabel37 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel38 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraExpandableGroupBoxPanel11 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraLabel39 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel40 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel41 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel42 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel43 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraExpandableGroupBoxPanel12 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.numericEditor21 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraGroupBox9 = new Infragistics.Win.Misc.UltraGroupBox();
            this.ultraLabel44 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraOptionSet4 = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.ultraCheckEditor20 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraButton16 = new Infragistics.Win.Misc.UltraButton();
            this.ultraButton17 = new Infragistics.Win.Misc.UltraButton();
            this.ultraLabel45 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraExpandableGroupBoxPanel13 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.ultraCheckEditor21 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraButton18 = new Infragistics.Win.Misc.UltraButton();
            this.ultraCheckEditor22 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor23 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraLabel46 = new Infragistics.Win.Misc.UltraLabel();
            this.numericEditor22 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel47 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel48 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraTrackBar3 = new Infragistics.Win.UltraWinEditors.UltraTrackBar();
            this.ultraLabel49 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraComboEditor2 = new Infragistics.Win.UltraWinEditors.UltraComboEditor();
            this.ultraCheckEditor24 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor25 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor26 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor27 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraCheckEditor28 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraExpandableGroupBoxPanel14 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            this.numericEditor23 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraLabel50 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraCheckEditor29 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraTrackBar4 = new Infragistics.Win.UltraWinEditors.UltraTrackBar();
            this.ultraCheckEditor30 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.numericEditor24 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.ultraCheckEditor31 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.ultraLabel51 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel52 = new Infragistics.Win.Misc.UltraLabel();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.listLabel1 = new evrilix.ListLabel14.ListLabel();
            this.components.Add(this.listLabel1);
            this.toolTip2 = new System.Windows.Forms.ToolTip(this.components);
            this.ultraPanel1.ClientArea.SuspendLayout();
            this.ultraPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox1)).BeginInit();
            this.ultraExpandableGroupBox1.SuspendLayout();
            this.ultraExpandableGroupBoxPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).BeginInit();
            this.ultraGroupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSet1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox2)).BeginInit();
            this.ultraExpandableGroupBox2.SuspendLayout();
            this.ultraExpandableGroupBoxPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox2)).BeginInit();
            this.ultraGroupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox3)).BeginInit();
            this.ultraExpandableGroupBox3.SuspendLayout();
            this.ultraExpandableGroupBoxPanel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox3)).BeginInit();
            this.ultraGroupBox3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox4)).BeginInit();
            this.ultraGroupBox4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox5)).BeginInit();
            this.ultraGroupBox5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor7)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox6)).BeginInit();
            this.ultraGroupBox6.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor8)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor9)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor10)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox4)).BeginInit();
            this.ultraExpandableGroupBox4.SuspendLayout();
            this.ultraExpandableGroupBoxPanel4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox5)).BeginInit();
            this.ultraExpandableGroupBox5.SuspendLayout();
            this.ultraExpandableGroupBoxPanel5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor11)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor12)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTrackBar1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor13)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox6)).BeginInit();
            this.ultraExpandableGroupBox6.SuspendLayout();
            this.ultraExpandableGroupBoxPanel6.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor7)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor8)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor9)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor10)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor11)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor12)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor13)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor14)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTrackBar2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraComboEditor1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor14)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor15)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor16)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor17)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor18)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox7)).BeginInit();
            this.ultraExpandableGroupBox7.SuspendLayout();
            this.ultraExpandableGroupBoxPanel7.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox7)).BeginInit();
            this.ultraGroupBox7.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor15)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSet2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox8)).BeginInit();
            this.ultraGroupBox8.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor19)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSet3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox8)).BeginInit();
            this.ultraExpandableGroupBox8.SuspendLayout();
            this.ultraExpandableGroupBoxPanel8.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor16)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor17)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor18)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor19)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor20)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraRadioButton1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraRadioButtonGroupManager1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraRadioButton2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraRadioButton3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox9)).BeginInit();
            this.ultraExpandableGroupBox9.SuspendLayout();
            this.ultraExpandableGroupBoxPanel9.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox10)).BeginInit();
            this.ultraExpandableGroupBox10.SuspendLayout();
            this.ultraExpandableGroupBoxPanel10.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor7)).BeginInit();
            this.ultraExpandableGroupBoxPanel11.SuspendLayout();
            this.ultraExpandableGroupBoxPanel12.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor21)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox9)).BeginInit();
            this.ultraGroupBox9.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSet4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor20)).BeginInit();
            this.ultraExpandableGroupBoxPanel13.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor21)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor22)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor23)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor22)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTrackBar3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraComboEditor2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor24)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor25)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor26)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor27)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor28)).BeginInit();
            this.ultraExpandableGroupBoxPanel14.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor23)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor29)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTrackBar4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor30)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor24)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor31)).BeginInit();
            this.SuspendLayout();
            // 
            // ultraPanel1
            // 
            this.ultraPanel1.AutoScroll = true;
            this.ultraPanel1.ClientArea.Controls.Add(this.button1);
            this.ultraPanel1.ClientArea.Controls.Add(this.ultraExpandableGroupBox1);
            this.ultraPanel1.ClientArea.Controls.Add(this.ultraExpandableGroupBox2);
            this.ultraPanel1.ClientArea.Controls.Add(this.ultraExpandableGroupBox3);
            this.ultraPanel1.ClientArea.Controls.Add(this.ultraExpandableGroupBox4);
            this.ultraPanel1.ClientArea.Controls.Add(this.ultraExpandableGroupBox5);
            this.ultraPanel1.ClientArea.Controls.Add(this.ultraExpandableGroupBox6);
            this.ultraPanel1.ClientArea.Controls.Add(this.ultraExpandableGroupBox7);
            this.ultraPanel1.ClientArea.Controls.Add(this.ultraExpandableGroupBox8);
            this.ultraPanel1.ClientArea.Controls.Add(this.ultraExpandableGroupBox9);
            this.ultraPanel1.ClientArea.Controls.Add(this.ultraExpandableGroupBox10);
            resources.ApplyResources(this.ultraPanel1, A.ZT.L(38585));
            this.ultraPanel1.Name = A.ZT.L(38585);
            // 
            // button1
            // 
            resources.ApplyResources(this.button1, A.ZT.L(45955));
            this.button1.Name = A.ZT.L(45955);
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.OnViewActivated);
            // 
            // ultraExpandableGroupBox1
            // 
            this.ultraExpandableGroupBox1.Controls.Add(this.ultraExpandableGroupBoxPanel1);
            resources.ApplyResources(this.ultraExpandableGroupBox1, A.ZT.L(45988));
            this.ultraExpandableGroupBox1.Expanded = false;
            this.ultraExpandableGroupBox1.ExpandedSize = new System.Drawing.Size(375, 300);
            this.ultraExpandableGroupBox1.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4;
            this.ultraExpandableGroupBox1.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOutsideBorder;
            this.ultraExpandableGroupBox1.Name = A.ZT.L(45988);
            // 
            // ultraExpandableGroupBoxPanel1
            // 
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this.ultraLabel1);
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this.numericEditor1);
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this.checkBox1);
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this.numericEditor2);
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this.ultraGroupBox1);
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this.ultraButton1);
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this.ultraButton2);
            this.ultraExpandableGroupBoxPanel1.Controls.Add(this.ultraLabel3);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel1, A.ZT.L(46027));
            this.ultraExpandableGroupBoxPanel1.Name = A.ZT.L(46027);
            // 
            // ultraLabel1
            // 
            resources.ApplyResources(appearance1, A.ZT.L(40773));
            this.ultraLabel1.Appearance = appearance1;
            resources.ApplyResources(this.ultraLabel1, A.ZT.L(46086));
            this.ultraLabel1.Name = A.ZT.L(46086);
            // 
            // numericEditor1
            // 
            this.numericEditor1.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor1.DecimalPlaces = 4;
            this.numericEditor1.LabelWidth = 45;
            resources.ApplyResources(this.numericEditor1, A.ZT.L(46125));
            this.numericEditor1.MaxValue = 10d;
            this.numericEditor1.Name = A.ZT.L(46125);
            this.numericEditor1.Value = 1d;
            this.numericEditor1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            this.numericEditor1.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // checkBox1
            // 
            resources.ApplyResources(this.checkBox1, A.ZT.L(46160));
            this.checkBox1.Name = A.ZT.L(46160);
            this.checkBox1.UseVisualStyleBackColor = true;
            this.checkBox1.CheckedChanged += new System.EventHandler(this.OnMultiTempCheckedChanged);
            // 
            // numericEditor2
            // 
            this.numericEditor2.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor2.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor2, A.ZT.L(46189));
            this.numericEditor2.MaxValue = 10000d;
            this.numericEditor2.Name = A.ZT.L(46189);
            this.numericEditor2.Value = 1d;
            this.numericEditor2.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            this.numericEditor2.ValueChanged += new System.EventHandler(this.OnGeneLengthValidated);
            this.numericEditor2.Enter += new System.EventHandler(this.OnGeneLengthEnter);
            this.numericEditor2.Leave += new System.EventHandler(this.OnGeneLengthReset);
            // 
            // ultraGroupBox1
            // 
            this.ultraGroupBox1.Controls.Add(this.ultraLabel2);
            this.ultraGroupBox1.Controls.Add(this.ultraOptionSet1);
            this.ultraGroupBox1.Controls.Add(this.ultraCheckEditor1);
            this.ultraGroupBox1.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGroupBox1.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOnBorder;
            resources.ApplyResources(this.ultraGroupBox1, A.ZT.L(46216));
            this.ultraGroupBox1.Name = A.ZT.L(46216);
            // 
            // ultraLabel2
            // 
            resources.ApplyResources(this.ultraLabel2, A.ZT.L(46245));
            this.ultraLabel2.Name = A.ZT.L(46245);
            // 
            // ultraOptionSet1
            // 
            this.ultraOptionSet1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem1.DataValue = A.ZT.L(46282);
            resources.ApplyResources(valueListItem1, A.ZT.L(46307));
            valueListItem1.ForceApplyResources = "";
            valueListItem2.DataValue = A.ZT.L(41806);
            resources.ApplyResources(valueListItem2, A.ZT.L(46338));
            valueListItem2.ForceApplyResources = "";
            valueListItem3.DataValue = A.ZT.L(41864);
            resources.ApplyResources(valueListItem3, A.ZT.L(46369));
            valueListItem3.ForceApplyResources = "";
            this.ultraOptionSet1.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2,
            valueListItem3});
            resources.ApplyResources(this.ultraOptionSet1, A.ZT.L(46400));
            this.ultraOptionSet1.Name = A.ZT.L(46400);
            this.ultraOptionSet1.ValueChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            this.ultraOptionSet1.Click += new System.EventHandler(this.OnOptionClicked);
            // 
            // ultraCheckEditor1
            // 
            resources.ApplyResources(this.ultraCheckEditor1, A.ZT.L(46443));
            this.ultraCheckEditor1.Name = A.ZT.L(46443);
            this.ultraCheckEditor1.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            this.ultraCheckEditor1.Click += new System.EventHandler(this.OnOptionClicked);
            // 
            // ultraButton1
            // 
            resources.ApplyResources(this.ultraButton1, A.ZT.L(46476));
            this.ultraButton1.Name = A.ZT.L(46476);
            this.ultraButton1.Click += new System.EventHandler(this.OnShowProtocolClicked);
            // 
            // ultraButton2
            // 
            resources.ApplyResources(this.ultraButton2, A.ZT.L(46495));
            this.ultraButton2.Name = A.ZT.L(46495);
            this.ultraButton2.Click += new System.EventHandler(this.OnMultiTempSettingsClicked);
            // 
            // ultraLabel3
            // 
            resources.ApplyResources(appearance2, A.ZT.L(39859));
            this.ultraLabel3.Appearance = appearance2;
            resources.ApplyResources(this.ultraLabel3, A.ZT.L(46530));
            this.ultraLabel3.Name = A.ZT.L(46530);
            // 
            // ultraExpandableGroupBox2
            // 
            this.ultraExpandableGroupBox2.Controls.Add(this.ultraExpandableGroupBoxPanel2);
            resources.ApplyResources(this.ultraExpandableGroupBox2, A.ZT.L(46555));
            this.ultraExpandableGroupBox2.Expanded = false;
            this.ultraExpandableGroupBox2.ExpandedSize = new System.Drawing.Size(375, 240);
            this.ultraExpandableGroupBox2.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4;
            this.ultraExpandableGroupBox2.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOutsideBorder;
            this.ultraExpandableGroupBox2.Name = A.ZT.L(46555);
            // 
            // ultraExpandableGroupBoxPanel2
            // 
            this.ultraExpandableGroupBoxPanel2.Controls.Add(this.ultraButton3);
            this.ultraExpandableGroupBoxPanel2.Controls.Add(this.ultraGroupBox2);
            this.ultraExpandableGroupBoxPanel2.Controls.Add(this.ultraButton6);
            this.ultraExpandableGroupBoxPanel2.Controls.Add(this.ultraButton7);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel2, A.ZT.L(46604));
            this.ultraExpandableGroupBoxPanel2.Name = A.ZT.L(46604);
            // 
            // ultraButton3
            // 
            resources.ApplyResources(this.ultraButton3, A.ZT.L(46663));
            this.ultraButton3.Name = A.ZT.L(46663);
            this.ultraButton3.Click += new System.EventHandler(this.OnPrintOutClicked);
            // 
            // ultraGroupBox2
            // 
            resources.ApplyResources(this.ultraGroupBox2, A.ZT.L(46698));
            this.ultraGroupBox2.Controls.Add(this.ultraButton4);
            this.ultraGroupBox2.Controls.Add(this.ultraLabel4);
            this.ultraGroupBox2.Controls.Add(this.ultraButton5);
            this.ultraGroupBox2.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGroupBox2.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOnBorder;
            this.ultraGroupBox2.Name = A.ZT.L(46698);
            // 
            // ultraButton4
            // 
            resources.ApplyResources(this.ultraButton4, A.ZT.L(46737));
            this.ultraButton4.Name = A.ZT.L(46737);
            this.ultraButton4.Click += new System.EventHandler(this.OnExtendedPrintOutClicked);
            // 
            // ultraLabel4
            // 
            resources.ApplyResources(appearance3, A.ZT.L(40135));
            this.ultraLabel4.Appearance = appearance3;
            resources.ApplyResources(this.ultraLabel4, A.ZT.L(46782));
            this.ultraLabel4.Name = A.ZT.L(46782);
            // 
            // ultraButton5
            // 
            resources.ApplyResources(this.ultraButton5, A.ZT.L(46817));
            this.ultraButton5.Name = A.ZT.L(46817);
            this.ultraButton5.Click += new System.EventHandler(this.OnSecondExtendedPrintOutClicked);
            // 
            // ultraButton6
            // 
            resources.ApplyResources(this.ultraButton6, A.ZT.L(46856));
            this.ultraButton6.Name = A.ZT.L(46856);
            this.ultraButton6.Click += new System.EventHandler(this.OnPrintSettingsClicked);
            // 
            // ultraButton7
            // 
            resources.ApplyResources(this.ultraButton7, A.ZT.L(46881));
            this.ultraButton7.Name = A.ZT.L(46881);
            this.ultraButton7.Click += new System.EventHandler(this.OnLicensedPrintOutClicked);
            this.ultraButton7.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnPrintOutMouseClick);
            // 
            // ultraExpandableGroupBox3
            // 
            this.ultraExpandableGroupBox3.Controls.Add(this.ultraExpandableGroupBoxPanel3);
            resources.ApplyResources(this.ultraExpandableGroupBox3, A.ZT.L(46916));
            this.ultraExpandableGroupBox3.Expanded = false;
            this.ultraExpandableGroupBox3.ExpandedSize = new System.Drawing.Size(375, 410);
            this.ultraExpandableGroupBox3.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4;
            this.ultraExpandableGroupBox3.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOutsideBorder;
            this.ultraExpandableGroupBox3.Name = A.ZT.L(46916);
            // 
            // ultraExpandableGroupBoxPanel3
            // 
            this.ultraExpandableGroupBoxPanel3.Controls.Add(this.ultraGroupBox3);
            this.ultraExpandableGroupBoxPanel3.Controls.Add(this.ultraGroupBox4);
            this.ultraExpandableGroupBoxPanel3.Controls.Add(this.ultraGroupBox5);
            this.ultraExpandableGroupBoxPanel3.Controls.Add(this.ultraGroupBox6);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel3, A.ZT.L(46945));
            this.ultraExpandableGroupBoxPanel3.Name = A.ZT.L(46945);
            // 
            // ultraGroupBox3
            // 
            resources.ApplyResources(this.ultraGroupBox3, A.ZT.L(47006));
            this.ultraGroupBox3.Controls.Add(this.ultraLabel5);
            this.ultraGroupBox3.Controls.Add(this.numericEditor3);
            this.ultraGroupBox3.Controls.Add(this.ultraLabel6);
            this.ultraGroupBox3.Controls.Add(this.ultraLabel7);
            this.ultraGroupBox3.Controls.Add(this.numericEditor4);
            this.ultraGroupBox3.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGroupBox3.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOnBorder;
            this.ultraGroupBox3.Name = A.ZT.L(47006);
            // 
            // ultraLabel5
            // 
            resources.ApplyResources(appearance4, A.ZT.L(40261));
            this.ultraLabel5.Appearance = appearance4;
            resources.ApplyResources(this.ultraLabel5, A.ZT.L(47039));
            this.ultraLabel5.Name = A.ZT.L(47039);
            // 
            // numericEditor3
            // 
            this.numericEditor3.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor3.DecimalPlaces = 3;
            resources.ApplyResources(this.numericEditor3, A.ZT.L(47064));
            this.numericEditor3.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.numericEditor3.LabelWidth = 60;
            this.numericEditor3.MaxValue = 1d;
            this.numericEditor3.Name = A.ZT.L(47064);
            this.numericEditor3.Value = 0.7;
            this.numericEditor3.ValueChanged += new System.EventHandler(this.OnFRsiValueChanged);
            // 
            // ultraLabel6
            // 
            resources.ApplyResources(appearance5, A.ZT.L(42021));
            this.ultraLabel6.Appearance = appearance5;
            resources.ApplyResources(this.ultraLabel6, A.ZT.L(47095));
            this.ultraLabel6.Name = A.ZT.L(47095);
            // 
            // ultraLabel7
            // 
            resources.ApplyResources(appearance6, A.ZT.L(42693));
            this.ultraLabel7.Appearance = appearance6;
            resources.ApplyResources(this.ultraLabel7, A.ZT.L(47120));
            this.ultraLabel7.Name = A.ZT.L(47120);
            // 
            // numericEditor4
            // 
            this.numericEditor4.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor4.DecimalPlaces = 3;
            this.numericEditor4.Editable = false;
            resources.ApplyResources(this.numericEditor4, A.ZT.L(47145));
            this.numericEditor4.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.numericEditor4.LabelWidth = 60;
            this.numericEditor4.MaxValue = 10000d;
            this.numericEditor4.MinValue = -10000d;
            this.numericEditor4.Name = A.ZT.L(47145);
            this.numericEditor4.Value = 1d;
            // 
            // ultraGroupBox4
            // 
            resources.ApplyResources(this.ultraGroupBox4, A.ZT.L(47178));
            this.ultraGroupBox4.Controls.Add(this.ultraLabel8);
            this.ultraGroupBox4.Controls.Add(this.numericEditor5);
            this.ultraGroupBox4.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGroupBox4.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOnBorder;
            this.ultraGroupBox4.Name = A.ZT.L(47178);
            // 
            // ultraLabel8
            // 
            resources.ApplyResources(appearance7, A.ZT.L(42716));
            this.ultraLabel8.Appearance = appearance7;
            resources.ApplyResources(this.ultraLabel8, A.ZT.L(47203));
            this.ultraLabel8.Name = A.ZT.L(47203);
            // 
            // numericEditor5
            // 
            this.numericEditor5.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor5.DecimalPlaces = 3;
            this.numericEditor5.Editable = false;
            resources.ApplyResources(this.numericEditor5, A.ZT.L(47228));
            this.numericEditor5.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.numericEditor5.LabelWidth = 60;
            this.numericEditor5.MaxValue = 10000d;
            this.numericEditor5.MinValue = -10000d;
            this.numericEditor5.Name = A.ZT.L(47228);
            this.numericEditor5.Value = 1d;
            this.numericEditor5.ValueChanged += new System.EventHandler(this.OnFRsiAutoCheckChanged);
            // 
            // ultraGroupBox5
            // 
            resources.ApplyResources(this.ultraGroupBox5, A.ZT.L(47251));
            this.ultraGroupBox5.Controls.Add(this.ultraCheckEditor2);
            this.ultraGroupBox5.Controls.Add(this.ultraLabel9);
            this.ultraGroupBox5.Controls.Add(this.ultraLabel10);
            this.ultraGroupBox5.Controls.Add(this.numericEditor6);
            this.ultraGroupBox5.Controls.Add(this.ultraLabel11);
            this.ultraGroupBox5.Controls.Add(this.ultraLabel12);
            this.ultraGroupBox5.Controls.Add(this.numericEditor7);
            this.ultraGroupBox5.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGroupBox5.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOnBorder;
            this.ultraGroupBox5.Name = A.ZT.L(47251);
            // 
            // ultraCheckEditor2
            // 
            resources.ApplyResources(this.ultraCheckEditor2, A.ZT.L(47272));
            this.ultraCheckEditor2.Name = A.ZT.L(47272);
            this.ultraCheckEditor2.CheckedChanged += new System.EventHandler(this.OnFRsiAutoCheckChanged);
            // 
            // ultraLabel9
            // 
            resources.ApplyResources(appearance8, A.ZT.L(42799));
            this.ultraLabel9.Appearance = appearance8;
            resources.ApplyResources(this.ultraLabel9, A.ZT.L(47313));
            this.ultraLabel9.Name = A.ZT.L(47313);
            // 
            // ultraLabel10
            // 
            resources.ApplyResources(appearance9, A.ZT.L(42856));
            this.ultraLabel10.Appearance = appearance9;
            resources.ApplyResources(this.ultraLabel10, A.ZT.L(47338));
            this.ultraLabel10.Name = A.ZT.L(47338);
            // 
            // numericEditor6
            // 
            this.numericEditor6.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor6.DecimalPlaces = 3;
            this.numericEditor6.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor6, A.ZT.L(47363));
            this.numericEditor6.MaxValue = 10000d;
            this.numericEditor6.MinValue = -10000d;
            this.numericEditor6.Name = A.ZT.L(47363);
            this.numericEditor6.Value = 1d;
            this.numericEditor6.ValueChanged += new System.EventHandler(this.OnFRsiValueChanged);
            // 
            // ultraLabel11
            // 
            resources.ApplyResources(appearance10, A.ZT.L(42913));
            this.ultraLabel11.Appearance = appearance10;
            resources.ApplyResources(this.ultraLabel11, A.ZT.L(47382));
            this.ultraLabel11.Name = A.ZT.L(47382);
            // 
            // ultraLabel12
            // 
            resources.ApplyResources(appearance11, A.ZT.L(43941));
            this.ultraLabel12.Appearance = appearance11;
            resources.ApplyResources(this.ultraLabel12, A.ZT.L(47407));
            this.ultraLabel12.Name = A.ZT.L(47407);
            // 
            // numericEditor7
            // 
            this.numericEditor7.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor7.DecimalPlaces = 3;
            this.numericEditor7.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor7, A.ZT.L(47432));
            this.numericEditor7.MaxValue = 10000d;
            this.numericEditor7.MinValue = -10000d;
            this.numericEditor7.Name = A.ZT.L(47432);
            this.numericEditor7.Value = 1d;
            this.numericEditor7.ValueChanged += new System.EventHandler(this.OnFRsiValueChanged);
            // 
            // ultraGroupBox6
            // 
            resources.ApplyResources(this.ultraGroupBox6, A.ZT.L(47451));
            this.ultraGroupBox6.Controls.Add(this.ultraLabel13);
            this.ultraGroupBox6.Controls.Add(this.numericEditor8);
            this.ultraGroupBox6.Controls.Add(this.ultraLabel14);
            this.ultraGroupBox6.Controls.Add(this.numericEditor9);
            this.ultraGroupBox6.Controls.Add(this.ultraLabel15);
            this.ultraGroupBox6.Controls.Add(this.numericEditor10);
            this.ultraGroupBox6.Controls.Add(this.ultraLabel16);
            this.ultraGroupBox6.Controls.Add(this.ultraCheckEditor3);
            this.ultraGroupBox6.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGroupBox6.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOnBorder;
            this.ultraGroupBox6.Name = A.ZT.L(47451);
            // 
            // ultraLabel13
            // 
            resources.ApplyResources(appearance12, A.ZT.L(44020));
            this.ultraLabel13.Appearance = appearance12;
            resources.ApplyResources(this.ultraLabel13, A.ZT.L(42655));
            this.ultraLabel13.Name = A.ZT.L(42655);
            // 
            // numericEditor8
            // 
            this.numericEditor8.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor8.DecimalPlaces = 3;
            this.numericEditor8.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor8, A.ZT.L(47482));
            this.numericEditor8.MaxValue = 10000d;
            this.numericEditor8.MinValue = -10000d;
            this.numericEditor8.Name = A.ZT.L(47482);
            this.numericEditor8.Value = 1d;
            this.numericEditor8.ValueChanged += new System.EventHandler(this.OnFRsiValueChanged);
            // 
            // ultraLabel14
            // 
            resources.ApplyResources(appearance13, A.ZT.L(44070));
            this.ultraLabel14.Appearance = appearance13;
            resources.ApplyResources(this.ultraLabel14, A.ZT.L(47503));
            this.ultraLabel14.Name = A.ZT.L(47503);
            // 
            // numericEditor9
            // 
            this.numericEditor9.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor9.DecimalPlaces = 4;
            this.numericEditor9.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor9, A.ZT.L(47522));
            this.numericEditor9.MaxValue = 10000d;
            this.numericEditor9.MinValue = -10000d;
            this.numericEditor9.Name = A.ZT.L(47522);
            this.numericEditor9.Value = 1d;
            this.numericEditor9.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            this.numericEditor9.ValueChanged += new System.EventHandler(this.OnFRsiValueChanged);
            // 
            // ultraLabel15
            // 
            resources.ApplyResources(appearance14, A.ZT.L(44095));
            this.ultraLabel15.Appearance = appearance14;
            resources.ApplyResources(this.ultraLabel15, A.ZT.L(47545));
            this.ultraLabel15.Name = A.ZT.L(47545);
            // 
            // numericEditor10
            // 
            this.numericEditor10.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor10.DecimalPlaces = 4;
            this.numericEditor10.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor10, A.ZT.L(47566));
            this.numericEditor10.MaxValue = 10000d;
            this.numericEditor10.MinValue = -10000d;
            this.numericEditor10.Name = A.ZT.L(47566);
            this.numericEditor10.Value = 1d;
            this.numericEditor10.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            this.numericEditor10.ValueChanged += new System.EventHandler(this.OnFRsiValueChanged);
            // 
            // ultraLabel16
            // 
            appearance15.BackColor = System.Drawing.Color.Transparent;
            appearance15.BackColorDisabled = System.Drawing.Color.Transparent;
            resources.ApplyResources(appearance15, A.ZT.L(44120));
            this.ultraLabel16.Appearance = appearance15;
            resources.ApplyResources(this.ultraLabel16, A.ZT.L(47589));
            this.ultraLabel16.Name = A.ZT.L(47589);
            // 
            // ultraCheckEditor3
            // 
            resources.ApplyResources(this.ultraCheckEditor3, A.ZT.L(47610));
            this.ultraCheckEditor3.Name = A.ZT.L(47610);
            this.ultraCheckEditor3.CheckedChanged += new System.EventHandler(this.OnFRsiAutoCheckChanged);
            // 
            // ultraExpandableGroupBox4
            // 
            this.ultraExpandableGroupBox4.Controls.Add(this.ultraExpandableGroupBoxPanel4);
            resources.ApplyResources(this.ultraExpandableGroupBox4, A.ZT.L(47649));
            this.ultraExpandableGroupBox4.Expanded = false;
            this.ultraExpandableGroupBox4.ExpandedSize = new System.Drawing.Size(375, 60);
            this.ultraExpandableGroupBox4.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4;
            this.ultraExpandableGroupBox4.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOutsideBorder;
            this.ultraExpandableGroupBox4.Name = A.ZT.L(47649);
            // 
            // ultraExpandableGroupBoxPanel4
            // 
            this.ultraExpandableGroupBoxPanel4.Controls.Add(this.ultraButton8);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel4, A.ZT.L(47676));
            this.ultraExpandableGroupBoxPanel4.Name = A.ZT.L(47676);
            // 
            // ultraButton8
            // 
            resources.ApplyResources(this.ultraButton8, A.ZT.L(36453));
            this.ultraButton8.Name = A.ZT.L(36453);
            this.ultraButton8.Click += new System.EventHandler(this.OnCreateFemFileClicked);
            // 
            // ultraExpandableGroupBox5
            // 
            this.ultraExpandableGroupBox5.Controls.Add(this.ultraExpandableGroupBoxPanel5);
            resources.ApplyResources(this.ultraExpandableGroupBox5, A.ZT.L(47735));
            this.ultraExpandableGroupBox5.Expanded = false;
            this.ultraExpandableGroupBox5.ExpandedSize = new System.Drawing.Size(375, 195);
            this.ultraExpandableGroupBox5.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4;
            this.ultraExpandableGroupBox5.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOutsideBorder;
            this.ultraExpandableGroupBox5.Name = A.ZT.L(47735);
            this.ultraExpandableGroupBox5.Click += new System.EventHandler(this.OnLicenseCheck);
            // 
            // ultraExpandableGroupBoxPanel5
            // 
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.numericEditor11);
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.ultraLabel17);
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.numericEditor12);
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.ultraLabel18);
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.ultraCheckEditor4);
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.ultraTrackBar1);
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.ultraCheckEditor5);
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.numericEditor13);
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.ultraCheckEditor6);
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.ultraLabel19);
            this.ultraExpandableGroupBoxPanel5.Controls.Add(this.ultraLabel20);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel5, A.ZT.L(47778));
            this.ultraExpandableGroupBoxPanel5.Name = A.ZT.L(47778);
            // 
            // numericEditor11
            // 
            this.numericEditor11.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor11.DecimalPlaces = 3;
            this.numericEditor11.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor11, A.ZT.L(47839));
            this.numericEditor11.MaxValue = 10d;
            this.numericEditor11.Name = A.ZT.L(47839);
            this.numericEditor11.Value = 1d;
            this.numericEditor11.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            this.numericEditor11.ValueChanged += new System.EventHandler(this.OnHeatFlowArrowSettingsChanged);
            // 
            // ultraLabel17
            // 
            resources.ApplyResources(appearance16, A.ZT.L(44145));
            this.ultraLabel17.Appearance = appearance16;
            resources.ApplyResources(this.ultraLabel17, A.ZT.L(47886));
            this.ultraLabel17.Name = A.ZT.L(47886);
            // 
            // numericEditor12
            // 
            this.numericEditor12.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor12.DecimalPlaces = 3;
            this.numericEditor12.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor12, A.ZT.L(47911));
            this.numericEditor12.MaxValue = 10d;
            this.numericEditor12.Name = A.ZT.L(47911);
            this.numericEditor12.Value = 1d;
            this.numericEditor12.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            this.numericEditor12.ValueChanged += new System.EventHandler(this.OnHeatFlowArrowSettingsChanged);
            // 
            // ultraLabel18
            // 
            resources.ApplyResources(appearance17, A.ZT.L(44170));
            this.ultraLabel18.Appearance = appearance17;
            resources.ApplyResources(this.ultraLabel18, A.ZT.L(47954));
            this.ultraLabel18.Name = A.ZT.L(47954);
            // 
            // ultraCheckEditor4
            // 
            resources.ApplyResources(this.ultraCheckEditor4, A.ZT.L(47979));
            this.ultraCheckEditor4.Name = A.ZT.L(47979);
            this.ultraCheckEditor4.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraTrackBar1
            // 
            resources.ApplyResources(this.ultraTrackBar1, A.ZT.L(48020));
            this.ultraTrackBar1.MaxValue = 100;
            this.ultraTrackBar1.MinValue = 10;
            this.ultraTrackBar1.Name = A.ZT.L(48020);
            this.ultraTrackBar1.Value = 10;
            this.ultraTrackBar1.ValueObject = 10;
            this.ultraTrackBar1.ValueChanged += new System.EventHandler(this.OnValueChanged);
            this.ultraTrackBar1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.OnPanelMouseDown);
            // 
            // ultraCheckEditor5
            // 
            resources.ApplyResources(this.ultraCheckEditor5, A.ZT.L(48079));
            this.ultraCheckEditor5.Name = A.ZT.L(48079);
            this.ultraCheckEditor5.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // numericEditor13
            // 
            this.numericEditor13.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor13.DecimalPlaces = 0;
            this.numericEditor13.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor13, A.ZT.L(48116));
            this.numericEditor13.MaxValue = 50d;
            this.numericEditor13.Name = A.ZT.L(48116);
            this.numericEditor13.Value = 10d;
            this.numericEditor13.ValueChanged += new System.EventHandler(this.OnHeatFlowIsoStepCountChanged);
            // 
            // ultraCheckEditor6
            // 
            resources.ApplyResources(this.ultraCheckEditor6, A.ZT.L(48155));
            this.ultraCheckEditor6.Name = A.ZT.L(48155);
            this.ultraCheckEditor6.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraLabel19
            // 
            resources.ApplyResources(appearance18, A.ZT.L(44195));
            this.ultraLabel19.Appearance = appearance18;
            resources.ApplyResources(this.ultraLabel19, A.ZT.L(48202));
            this.ultraLabel19.Name = A.ZT.L(48202);
            // 
            // ultraLabel20
            // 
            resources.ApplyResources(appearance19, A.ZT.L(48227));
            this.ultraLabel20.Appearance = appearance19;
            resources.ApplyResources(this.ultraLabel20, A.ZT.L(48252));
            this.ultraLabel20.Name = A.ZT.L(48252);
            // 
            // ultraExpandableGroupBox6
            // 
            this.ultraExpandableGroupBox6.Controls.Add(this.ultraExpandableGroupBoxPanel6);
            resources.ApplyResources(this.ultraExpandableGroupBox6, A.ZT.L(48277));
            this.ultraExpandableGroupBox6.ExpandedSize = new System.Drawing.Size(375, 600);
            this.ultraExpandableGroupBox6.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4;
            this.ultraExpandableGroupBox6.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOutsideBorder;
            this.ultraExpandableGroupBox6.Name = A.ZT.L(48277);
            // 
            // ultraExpandableGroupBoxPanel6
            // 
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor7);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor8);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor9);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor10);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraButton9);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor11);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraButton10);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor12);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor13);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraLabel21);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.numericEditor14);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraLabel22);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraLabel23);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraTrackBar2);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraLabel24);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraComboEditor1);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor14);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor15);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor16);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor17);
            this.ultraExpandableGroupBoxPanel6.Controls.Add(this.ultraCheckEditor18);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel6, A.ZT.L(48324));
            this.ultraExpandableGroupBoxPanel6.Name = A.ZT.L(48324);
            // 
            // ultraCheckEditor7
            // 
            resources.ApplyResources(this.ultraCheckEditor7, A.ZT.L(48383));
            this.ultraCheckEditor7.Name = A.ZT.L(48383);
            this.ultraCheckEditor7.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraCheckEditor8
            // 
            resources.ApplyResources(this.ultraCheckEditor8, A.ZT.L(48426));
            this.ultraCheckEditor8.Name = A.ZT.L(48426);
            this.ultraCheckEditor8.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraCheckEditor9
            // 
            resources.ApplyResources(this.ultraCheckEditor9, A.ZT.L(48467));
            this.ultraCheckEditor9.Name = A.ZT.L(48467);
            this.ultraCheckEditor9.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraCheckEditor10
            // 
            resources.ApplyResources(this.ultraCheckEditor10, A.ZT.L(48496));
            this.ultraCheckEditor10.Name = A.ZT.L(48496);
            this.ultraCheckEditor10.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraButton9
            // 
            resources.ApplyResources(this.ultraButton9, A.ZT.L(48537));
            appearance20.BackColor = System.Drawing.Color.Transparent;
            appearance20.BackColorDisabled = System.Drawing.Color.Transparent;
            this.ultraButton9.Appearance = appearance20;
            this.ultraButton9.Name = A.ZT.L(48537);
            this.ultraButton9.Click += new System.EventHandler(this.OnPictureSettingsClicked);
            this.ultraButton9.MouseUp += new System.Windows.Forms.MouseEventHandler(this.OnPanelMouseDown);
            // 
            // ultraCheckEditor11
            // 
            resources.ApplyResources(this.ultraCheckEditor11, A.ZT.L(48584));
            this.ultraCheckEditor11.Name = A.ZT.L(48584);
            this.ultraCheckEditor11.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraButton10
            // 
            resources.ApplyResources(this.ultraButton10, A.ZT.L(48619));
            appearance21.BackColor = System.Drawing.Color.Transparent;
            appearance21.BackColorDisabled = System.Drawing.Color.Transparent;
            this.ultraButton10.Appearance = appearance21;
            this.ultraButton10.Name = A.ZT.L(48619);
            this.ultraButton10.Click += new System.EventHandler(this.OnExtraDialogClicked);
            // 
            // ultraCheckEditor12
            // 
            resources.ApplyResources(this.ultraCheckEditor12, A.ZT.L(48654));
            this.ultraCheckEditor12.Name = A.ZT.L(48654);
            this.ultraCheckEditor12.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraCheckEditor13
            // 
            resources.ApplyResources(this.ultraCheckEditor13, A.ZT.L(48699));
            this.ultraCheckEditor13.Name = A.ZT.L(48699);
            this.ultraCheckEditor13.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraLabel21
            // 
            resources.ApplyResources(appearance22, A.ZT.L(48724));
            this.ultraLabel21.Appearance = appearance22;
            resources.ApplyResources(this.ultraLabel21, A.ZT.L(42621));
            this.ultraLabel21.Name = A.ZT.L(42621);
            // 
            // numericEditor14
            // 
            this.numericEditor14.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor14.DecimalPlaces = 2;
            this.numericEditor14.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor14, A.ZT.L(48749));
            this.numericEditor14.MaxValue = 1000d;
            this.numericEditor14.Name = A.ZT.L(48749);
            this.numericEditor14.Value = 1d;
            this.numericEditor14.ValueChanging += new System.EventHandler(this.OnIsoStepDistanceChanged);
            this.numericEditor14.ValueChanged += new System.EventHandler(this.OnIsoStepDistanceChanged);
            // 
            // ultraLabel22
            // 
            resources.ApplyResources(appearance23, A.ZT.L(48788));
            this.ultraLabel22.Appearance = appearance23;
            resources.ApplyResources(this.ultraLabel22, A.ZT.L(42587));
            this.ultraLabel22.Name = A.ZT.L(42587);
            // 
            // ultraLabel23
            // 
            resources.ApplyResources(appearance24, A.ZT.L(48813));
            this.ultraLabel23.Appearance = appearance24;
            resources.ApplyResources(this.ultraLabel23, A.ZT.L(40796));
            this.ultraLabel23.Name = A.ZT.L(40796);
            // 
            // ultraTrackBar2
            // 
            resources.ApplyResources(this.ultraTrackBar2, A.ZT.L(48838));
            this.ultraTrackBar2.MaxValue = 100;
            this.ultraTrackBar2.MinValue = 10;
            this.ultraTrackBar2.Name = A.ZT.L(48838);
            this.ultraTrackBar2.Value = 10;
            this.ultraTrackBar2.ValueObject = 10;
            this.ultraTrackBar2.ValueChanged += new System.EventHandler(this.OnValueChanged);
            this.ultraTrackBar2.MouseUp += new System.Windows.Forms.MouseEventHandler(this.OnPanelMouseDown);
            // 
            // ultraLabel24
            // 
            resources.ApplyResources(appearance25, A.ZT.L(48889));
            this.ultraLabel24.Appearance = appearance25;
            resources.ApplyResources(this.ultraLabel24, A.ZT.L(38631));
            this.ultraLabel24.Name = A.ZT.L(38631);
            // 
            // ultraComboEditor1
            // 
            resources.ApplyResources(this.ultraComboEditor1, A.ZT.L(48914));
            this.ultraComboEditor1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007;
            valueListItem4.DataValue = A.ZT.L(41748);
            resources.ApplyResources(valueListItem4, A.ZT.L(48949));
            valueListItem4.ForceApplyResources = "";
            valueListItem5.DataValue = A.ZT.L(41806);
            resources.ApplyResources(valueListItem5, A.ZT.L(48980));
            valueListItem5.ForceApplyResources = "";
            valueListItem6.DataValue = A.ZT.L(41864);
            resources.ApplyResources(valueListItem6, A.ZT.L(49011));
            valueListItem6.ForceApplyResources = "";
            valueListItem7.DataValue = A.ZT.L(41922);
            resources.ApplyResources(valueListItem7, A.ZT.L(49042));
            valueListItem7.ForceApplyResources = "";
            this.ultraComboEditor1.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem4,
            valueListItem5,
            valueListItem6,
            valueListItem7});
            this.ultraComboEditor1.Name = A.ZT.L(48914);
            this.ultraComboEditor1.SelectionChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraCheckEditor14
            // 
            resources.ApplyResources(this.ultraCheckEditor14, A.ZT.L(49073));
            this.ultraCheckEditor14.Name = A.ZT.L(49073);
            this.ultraCheckEditor14.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraCheckEditor15
            // 
            resources.ApplyResources(this.ultraCheckEditor15, A.ZT.L(49104));
            this.ultraCheckEditor15.Name = A.ZT.L(49104);
            this.ultraCheckEditor15.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraCheckEditor16
            // 
            resources.ApplyResources(this.ultraCheckEditor16, A.ZT.L(49135));
            this.ultraCheckEditor16.Name = A.ZT.L(49135);
            this.ultraCheckEditor16.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraCheckEditor17
            // 
            resources.ApplyResources(this.ultraCheckEditor17, A.ZT.L(49168));
            this.ultraCheckEditor17.Name = A.ZT.L(49168);
            this.ultraCheckEditor17.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraCheckEditor18
            // 
            resources.ApplyResources(this.ultraCheckEditor18, A.ZT.L(49209));
            this.ultraCheckEditor18.Name = A.ZT.L(49209);
            this.ultraCheckEditor18.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            // 
            // ultraExpandableGroupBox7
            // 
            this.ultraExpandableGroupBox7.Controls.Add(this.ultraExpandableGroupBoxPanel7);
            resources.ApplyResources(this.ultraExpandableGroupBox7, A.ZT.L(49238));
            this.ultraExpandableGroupBox7.Expanded = false;
            this.ultraExpandableGroupBox7.ExpandedSize = new System.Drawing.Size(375, 280);
            this.ultraExpandableGroupBox7.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4;
            this.ultraExpandableGroupBox7.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOutsideBorder;
            this.ultraExpandableGroupBox7.Name = A.ZT.L(49238);
            // 
            // ultraExpandableGroupBoxPanel7
            // 
            this.ultraExpandableGroupBoxPanel7.Controls.Add(this.ultraGroupBox7);
            this.ultraExpandableGroupBoxPanel7.Controls.Add(this.ultraButton12);
            this.ultraExpandableGroupBoxPanel7.Controls.Add(this.ultraGroupBox8);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel7, A.ZT.L(49279));
            this.ultraExpandableGroupBoxPanel7.Name = A.ZT.L(49279);
            // 
            // ultraGroupBox7
            // 
            resources.ApplyResources(this.ultraGroupBox7, A.ZT.L(49338));
            this.ultraGroupBox7.Controls.Add(this.ultraButton11);
            this.ultraGroupBox7.Controls.Add(this.ultraLabel25);
            this.ultraGroupBox7.Controls.Add(this.numericEditor15);
            this.ultraGroupBox7.Controls.Add(this.ultraLabel26);
            this.ultraGroupBox7.Controls.Add(this.ultraOptionSet2);
            this.ultraGroupBox7.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGroupBox7.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOnBorder;
            this.ultraGroupBox7.Name = A.ZT.L(49338);
            // 
            // ultraButton11
            // 
            resources.ApplyResources(this.ultraButton11, A.ZT.L(42566));
            this.ultraButton11.Name = A.ZT.L(42566);
            this.ultraButton11.Click += new System.EventHandler(this.OnAdditionalOptionClicked);
            // 
            // ultraLabel25
            // 
            resources.ApplyResources(appearance26, A.ZT.L(49371));
            this.ultraLabel25.Appearance = appearance26;
            resources.ApplyResources(this.ultraLabel25, A.ZT.L(42938));
            this.ultraLabel25.Name = A.ZT.L(42938);
            // 
            // numericEditor15
            // 
            this.numericEditor15.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor15.DecimalPlaces = 2;
            this.numericEditor15.Editable = false;
            this.numericEditor15.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor15, A.ZT.L(49396));
            this.numericEditor15.MaxValue = 10000d;
            this.numericEditor15.Name = A.ZT.L(49396);
            this.numericEditor15.Value = 1d;
            this.numericEditor15.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraLabel26
            // 
            resources.ApplyResources(appearance27, A.ZT.L(49423));
            this.ultraLabel26.Appearance = appearance27;
            resources.ApplyResources(this.ultraLabel26, A.ZT.L(42879));
            this.ultraLabel26.Name = A.ZT.L(42879);
            // 
            // ultraOptionSet2
            // 
            appearance28.BackColor = System.Drawing.Color.Transparent;
            appearance28.BackColorDisabled = System.Drawing.Color.Transparent;
            this.ultraOptionSet2.Appearance = appearance28;
            this.ultraOptionSet2.BackColor = System.Drawing.Color.Transparent;
            this.ultraOptionSet2.BackColorInternal = System.Drawing.Color.Transparent;
            this.ultraOptionSet2.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem8.DataValue = A.ZT.L(45644);
            resources.ApplyResources(valueListItem8, A.ZT.L(49448));
            valueListItem8.ForceApplyResources = "";
            valueListItem9.DataValue = A.ZT.L(45663);
            resources.ApplyResources(valueListItem9, A.ZT.L(49479));
            valueListItem9.ForceApplyResources = "";
            valueListItem10.DataValue = A.ZT.L(49510);
            resources.ApplyResources(valueListItem10, A.ZT.L(49527));
            valueListItem10.ForceApplyResources = "";
            this.ultraOptionSet2.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem8,
            valueListItem9,
            valueListItem10});
            resources.ApplyResources(this.ultraOptionSet2, A.ZT.L(49558));
            this.ultraOptionSet2.Name = A.ZT.L(49558);
            this.ultraOptionSet2.UseFlatMode = Infragistics.Win.DefaultableBoolean.True;
            this.ultraOptionSet2.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraButton12
            // 
            resources.ApplyResources(this.ultraButton12, A.ZT.L(49591));
            appearance29.BackColor = System.Drawing.Color.Transparent;
            appearance29.BackColorDisabled = System.Drawing.Color.Transparent;
            this.ultraButton12.Appearance = appearance29;
            this.ultraButton12.Name = A.ZT.L(49591);
            this.ultraButton12.Click += new System.EventHandler(this.eHeadUndLAdialogtoolStripMenuItem_Click);
            // 
            // ultraGroupBox8
            // 
            resources.ApplyResources(this.ultraGroupBox8, A.ZT.L(49616));
            this.ultraGroupBox8.Controls.Add(this.ultraCheckEditor19);
            this.ultraGroupBox8.Controls.Add(this.ultraLabel27);
            this.ultraGroupBox8.Controls.Add(this.ultraOptionSet3);
            this.ultraGroupBox8.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGroupBox8.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOnBorder;
            this.ultraGroupBox8.Name = A.ZT.L(49616);
            // 
            // ultraCheckEditor19
            // 
            resources.ApplyResources(this.ultraCheckEditor19, A.ZT.L(49639));
            this.ultraCheckEditor19.Name = A.ZT.L(49639);
            this.ultraCheckEditor19.CheckedChanged += new System.EventHandler(this.OnCalculationOptionClicked);
            this.ultraCheckEditor19.MouseClick += new System.Windows.Forms.MouseEventHandler(this.OnPanelMouseDown);
            // 
            // ultraLabel27
            // 
            resources.ApplyResources(this.ultraLabel27, A.ZT.L(13327));
            appearance30.BackColor = System.Drawing.Color.DarkGray;
            resources.ApplyResources(appearance30, A.ZT.L(49670));
            this.ultraLabel27.Appearance = appearance30;
            this.ultraLabel27.Name = A.ZT.L(13327);
            // 
            // ultraOptionSet3
            // 
            appearance31.BackColor = System.Drawing.Color.Transparent;
            appearance31.BackColorDisabled = System.Drawing.Color.Transparent;
            this.ultraOptionSet3.Appearance = appearance31;
            this.ultraOptionSet3.BackColor = System.Drawing.Color.Transparent;
            this.ultraOptionSet3.BackColorInternal = System.Drawing.Color.Transparent;
            this.ultraOptionSet3.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem11.DataValue = A.ZT.L(45644);
            resources.ApplyResources(valueListItem11, A.ZT.L(49695));
            valueListItem11.ForceApplyResources = "";
            valueListItem12.DataValue = A.ZT.L(45663);
            resources.ApplyResources(valueListItem12, A.ZT.L(49726));
            valueListItem12.ForceApplyResources = "";
            this.ultraOptionSet3.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem11,
            valueListItem12});
            resources.ApplyResources(this.ultraOptionSet3, A.ZT.L(49757));
            this.ultraOptionSet3.Name = A.ZT.L(49757);
            this.ultraOptionSet3.UseFlatMode = Infragistics.Win.DefaultableBoolean.True;
            this.ultraOptionSet3.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraExpandableGroupBox8
            // 
            this.ultraExpandableGroupBox8.Controls.Add(this.ultraExpandableGroupBoxPanel8);
            resources.ApplyResources(this.ultraExpandableGroupBox8, A.ZT.L(49786));
            this.ultraExpandableGroupBox8.Expanded = false;
            this.ultraExpandableGroupBox8.ExpandedSize = new System.Drawing.Size(375, 314);
            this.ultraExpandableGroupBox8.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded1;
            this.ultraExpandableGroupBox8.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOutsideBorder;
            this.ultraExpandableGroupBox8.Name = A.ZT.L(49786);
            this.toolTip2.SetToolTip(this.ultraExpandableGroupBox8, resources.GetString(A.ZT.L(49823)));
            // 
            // ultraExpandableGroupBoxPanel8
            // 
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraButton13);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraButton14);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraLabel28);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.numericEditor16);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraLabel29);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraLabel30);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.numericEditor17);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraLabel31);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraTextEditor1);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraLabel32);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.numericEditor18);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraLabel33);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraLabel34);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.numericEditor19);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraLabel35);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraButton15);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.numericEditor20);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraLabel36);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraRadioButton1);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraRadioButton2);
            this.ultraExpandableGroupBoxPanel8.Controls.Add(this.ultraRadioButton3);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel8, A.ZT.L(49876));
            this.ultraExpandableGroupBoxPanel8.Name = A.ZT.L(49876);
            // 
            // ultraButton13
            // 
            resources.ApplyResources(this.ultraButton13, A.ZT.L(49937));
            this.ultraButton13.Name = A.ZT.L(49937);
            this.toolTip2.SetToolTip(this.ultraButton13, resources.GetString(A.ZT.L(49964)));
            this.ultraButton13.Click += new System.EventHandler(this.OnAdditionalOptionClicked);
            // 
            // ultraButton14
            // 
            resources.ApplyResources(this.ultraButton14, A.ZT.L(50007));
            this.ultraButton14.Name = A.ZT.L(50007);
            this.toolTip2.SetToolTip(this.ultraButton14, resources.GetString(A.ZT.L(50034)));
            this.ultraButton14.Click += new System.EventHandler(this.OnAdditionalOptionClicked);
            // 
            // ultraLabel28
            // 
            resources.ApplyResources(appearance32, A.ZT.L(43042));
            this.ultraLabel28.Appearance = appearance32;
            resources.ApplyResources(this.ultraLabel28, A.ZT.L(43642));
            this.ultraLabel28.Name = A.ZT.L(43642);
            // 
            // numericEditor16
            // 
            this.numericEditor16.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor16.DecimalPlaces = 2;
            this.numericEditor16.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor16, A.ZT.L(43671));
            this.numericEditor16.MaxValue = 1000d;
            this.numericEditor16.MinValue = -1000d;
            this.numericEditor16.Name = A.ZT.L(43671);
            this.toolTip2.SetToolTip(this.numericEditor16, resources.GetString(A.ZT.L(50077)));
            this.numericEditor16.Value = 0.08;
            this.numericEditor16.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraLabel29
            // 
            resources.ApplyResources(appearance33, A.ZT.L(50122));
            this.ultraLabel29.Appearance = appearance33;
            resources.ApplyResources(this.ultraLabel29, A.ZT.L(43700));
            this.ultraLabel29.Name = A.ZT.L(43700);
            this.toolTip2.SetToolTip(this.ultraLabel29, resources.GetString(A.ZT.L(50147)));
            // 
            // ultraLabel30
            // 
            resources.ApplyResources(appearance34, A.ZT.L(50190));
            this.ultraLabel30.Appearance = appearance34;
            resources.ApplyResources(this.ultraLabel30, A.ZT.L(43966));
            this.ultraLabel30.Name = A.ZT.L(43966);
            // 
            // numericEditor17
            // 
            this.numericEditor17.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor17.DecimalPlaces = 2;
            this.numericEditor17.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor17, A.ZT.L(43993));
            this.numericEditor17.MaxValue = 1000d;
            this.numericEditor17.MinValue = -1000d;
            this.numericEditor17.Name = A.ZT.L(43993);
            this.toolTip2.SetToolTip(this.numericEditor17, resources.GetString(A.ZT.L(50215)));
            this.numericEditor17.Value = -1.5;
            this.numericEditor17.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraLabel31
            // 
            resources.ApplyResources(appearance35, A.ZT.L(50258));
            this.ultraLabel31.Appearance = appearance35;
            resources.ApplyResources(this.ultraLabel31, A.ZT.L(44045));
            this.ultraLabel31.Name = A.ZT.L(44045);
            this.toolTip2.SetToolTip(this.ultraLabel31, resources.GetString(A.ZT.L(50283)));
            // 
            // ultraTextEditor1
            // 
            resources.ApplyResources(this.ultraTextEditor1, A.ZT.L(50324));
            this.ultraTextEditor1.Name = A.ZT.L(50324);
            this.ultraTextEditor1.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraLabel32
            // 
            resources.ApplyResources(appearance36, A.ZT.L(50351));
            this.ultraLabel32.Appearance = appearance36;
            resources.ApplyResources(this.ultraLabel32, A.ZT.L(43727));
            this.ultraLabel32.Name = A.ZT.L(43727);
            // 
            // numericEditor18
            // 
            this.numericEditor18.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor18.DecimalPlaces = 2;
            this.numericEditor18.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor18, A.ZT.L(43758));
            this.numericEditor18.MaxValue = 1000d;
            this.numericEditor18.MinValue = -1000d;
            this.numericEditor18.Name = A.ZT.L(43758);
            this.toolTip2.SetToolTip(this.numericEditor18, resources.GetString(A.ZT.L(50376)));
            this.numericEditor18.Value = 0.12;
            this.numericEditor18.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraLabel33
            // 
            resources.ApplyResources(appearance37, A.ZT.L(50423));
            this.ultraLabel33.Appearance = appearance37;
            resources.ApplyResources(this.ultraLabel33, A.ZT.L(43789));
            this.ultraLabel33.Name = A.ZT.L(43789);
            this.toolTip2.SetToolTip(this.ultraLabel33, resources.GetString(A.ZT.L(50448)));
            // 
            // ultraLabel34
            // 
            resources.ApplyResources(appearance38, A.ZT.L(50493));
            this.ultraLabel34.Appearance = appearance38;
            resources.ApplyResources(this.ultraLabel34, A.ZT.L(43818));
            this.ultraLabel34.Name = A.ZT.L(43818);
            // 
            // numericEditor19
            // 
            this.numericEditor19.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor19.DecimalPlaces = 2;
            this.numericEditor19.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor19, A.ZT.L(43849));
            this.numericEditor19.MaxValue = 1000d;
            this.numericEditor19.MinValue = -1000d;
            this.numericEditor19.Name = A.ZT.L(43849);
            this.toolTip2.SetToolTip(this.numericEditor19, resources.GetString(A.ZT.L(50518)));
            this.numericEditor19.Value = 0.04;
            this.numericEditor19.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraLabel35
            // 
            resources.ApplyResources(appearance39, A.ZT.L(50565));
            this.ultraLabel35.Appearance = appearance39;
            resources.ApplyResources(this.ultraLabel35, A.ZT.L(43880));
            this.ultraLabel35.Name = A.ZT.L(43880);
            this.toolTip2.SetToolTip(this.ultraLabel35, resources.GetString(A.ZT.L(50590)));
            // 
            // ultraButton15
            // 
            resources.ApplyResources(this.ultraButton15, A.ZT.L(50635));
            this.ultraButton15.Name = A.ZT.L(50635);
            this.ultraButton15.Click += new System.EventHandler(this.OnAdditionalOptionClicked);
            // 
            // numericEditor20
            // 
            this.numericEditor20.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor20.DecimalPlaces = 0;
            this.numericEditor20.LabelWidth = 60;
            resources.ApplyResources(this.numericEditor20, A.ZT.L(50660));
            this.numericEditor20.MaxValue = 1000d;
            this.numericEditor20.Name = A.ZT.L(50660);
            this.numericEditor20.Value = 219d;
            this.numericEditor20.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraLabel36
            // 
            resources.ApplyResources(appearance40, A.ZT.L(50681));
            this.ultraLabel36.Appearance = appearance40;
            resources.ApplyResources(this.ultraLabel36, A.ZT.L(50706));
            this.ultraLabel36.Name = A.ZT.L(50706);
            // 
            // ultraRadioButton1
            // 
            appearance41.BackColor = System.Drawing.Color.Transparent;
            appearance41.BackColorDisabled = System.Drawing.Color.Transparent;
            this.ultraRadioButton1.Appearance = appearance41;
            this.ultraRadioButton1.BackColor = System.Drawing.Color.Transparent;
            this.ultraRadioButton1.BackColorInternal = System.Drawing.Color.Transparent;
            this.ultraRadioButton1.GroupManager = this.ultraRadioButtonGroupManager1;
            resources.ApplyResources(this.ultraRadioButton1, A.ZT.L(50725));
            this.ultraRadioButton1.Name = A.ZT.L(50725);
            this.toolTip2.SetToolTip(this.ultraRadioButton1, resources.GetString(A.ZT.L(50748)));
            this.ultraRadioButton1.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this.ultraRadioButton1.CheckedChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraRadioButton2
            // 
            appearance42.BackColor = System.Drawing.Color.Transparent;
            appearance42.BackColorDisabled = System.Drawing.Color.Transparent;
            this.ultraRadioButton2.Appearance = appearance42;
            this.ultraRadioButton2.BackColor = System.Drawing.Color.Transparent;
            this.ultraRadioButton2.BackColorInternal = System.Drawing.Color.Transparent;
            this.ultraRadioButton2.GroupManager = this.ultraRadioButtonGroupManager1;
            resources.ApplyResources(this.ultraRadioButton2, A.ZT.L(50787));
            this.ultraRadioButton2.Name = A.ZT.L(50787);
            this.toolTip2.SetToolTip(this.ultraRadioButton2, resources.GetString(A.ZT.L(50816)));
            this.ultraRadioButton2.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this.ultraRadioButton2.CheckedChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraRadioButton3
            // 
            this.ultraRadioButton3.BackColor = System.Drawing.Color.Transparent;
            this.ultraRadioButton3.BackColorInternal = System.Drawing.Color.Transparent;
            this.ultraRadioButton3.GroupManager = this.ultraRadioButtonGroupManager1;
            appearance43.BackColor = System.Drawing.Color.Transparent;
            this.ultraRadioButton3.HotTrackingAppearance = appearance43;
            resources.ApplyResources(this.ultraRadioButton3, A.ZT.L(50861));
            this.ultraRadioButton3.Name = A.ZT.L(50861);
            this.toolTip2.SetToolTip(this.ultraRadioButton3, resources.GetString(A.ZT.L(50890)));
            this.ultraRadioButton3.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this.ultraRadioButton3.CheckedChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraExpandableGroupBox9
            // 
            this.ultraExpandableGroupBox9.Controls.Add(this.ultraExpandableGroupBoxPanel9);
            resources.ApplyResources(this.ultraExpandableGroupBox9, A.ZT.L(50935));
            this.ultraExpandableGroupBox9.Expanded = false;
            this.ultraExpandableGroupBox9.ExpandedSize = new System.Drawing.Size(375, 130);
            this.ultraExpandableGroupBox9.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4;
            this.ultraExpandableGroupBox9.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOutsideBorder;
            this.ultraExpandableGroupBox9.Name = A.ZT.L(50935);
            // 
            // ultraExpandableGroupBoxPanel9
            // 
            this.ultraExpandableGroupBoxPanel9.Controls.Add(this.ultraTextEditor2);
            this.ultraExpandableGroupBoxPanel9.Controls.Add(this.ultraTextEditor3);
            this.ultraExpandableGroupBoxPanel9.Controls.Add(this.ultraTextEditor4);
            this.ultraExpandableGroupBoxPanel9.Controls.Add(this.ultraTextEditor5);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel9, A.ZT.L(50970));
            this.ultraExpandableGroupBoxPanel9.Name = A.ZT.L(50970);
            // 
            // ultraTextEditor2
            // 
            resources.ApplyResources(this.ultraTextEditor2, A.ZT.L(51029));
            this.ultraTextEditor2.Name = A.ZT.L(51029);
            // 
            // ultraTextEditor3
            // 
            resources.ApplyResources(this.ultraTextEditor3, A.ZT.L(51052));
            this.ultraTextEditor3.Name = A.ZT.L(51052);
            // 
            // ultraTextEditor4
            // 
            resources.ApplyResources(this.ultraTextEditor4, A.ZT.L(51075));
            this.ultraTextEditor4.Name = A.ZT.L(51075);
            // 
            // ultraTextEditor5
            // 
            resources.ApplyResources(this.ultraTextEditor5, A.ZT.L(38608));
            this.ultraTextEditor5.Name = A.ZT.L(38608);
            // 
            // ultraExpandableGroupBox10
            // 
            this.ultraExpandableGroupBox10.Controls.Add(this.ultraExpandableGroupBoxPanel10);
            resources.ApplyResources(this.ultraExpandableGroupBox10, A.ZT.L(51098));
            this.ultraExpandableGroupBox10.Expanded = false;
            this.ultraExpandableGroupBox10.ExpandedSize = new System.Drawing.Size(375, 90);
            this.ultraExpandableGroupBox10.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4;
            this.ultraExpandableGroupBox10.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOutsideBorder;
            this.ultraExpandableGroupBox10.Name = A.ZT.L(51098);
            // 
            // ultraExpandableGroupBoxPanel10
            // 
            this.ultraExpandableGroupBoxPanel10.Controls.Add(this.ultraTextEditor6);
            this.ultraExpandableGroupBoxPanel10.Controls.Add(this.ultraTextEditor7);
            this.ultraExpandableGroupBoxPanel10.Controls.Add(this.ultraLabel37);
            this.ultraExpandableGroupBoxPanel10.Controls.Add(this.ultraLabel38);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel10, A.ZT.L(51145));
            this.ultraExpandableGroupBoxPanel10.Name = A.ZT.L(51145);
            // 
            // ultraTextEditor6
            // 
            resources.ApplyResources(this.ultraTextEditor6, A.ZT.L(51204));
            this.ultraTextEditor6.Name = A.ZT.L(51204);
            // 
            // ultraTextEditor7
            // 
            resources.ApplyResources(this.ultraTextEditor7, A.ZT.L(51235));
            this.ultraTextEditor7.Name = A.ZT.L(51235);
            this.ultraTextEditor7.ValueChanged += new System.EventHandler(this.OnValueChanged);
            // 
            // ultraLabel37
            // 
            resources.ApplyResources(appearance44, A.ZT.L(51264));
            this.ultraLabel37.Appearance = appearance44;
            resources.ApplyResources(this.ultraLabel37, A.ZT.L(51289));
            this.ultraLabel37.Name = A.ZT.L(51289);
            // 
            // ultraLabel38
            // 
            resources.ApplyResources(appearance45, A.ZT.L(51318));
            this.ultraLabel38.Appearance = appearance45;
            resources.ApplyResources(this.ultraLabel38, A.ZT.L(51343));
            this.ultraLabel38.Name = A.ZT.L(51343);
            // 
            // ultraExpandableGroupBoxPanel11
            // 
            this.ultraExpandableGroupBoxPanel11.Controls.Add(this.ultraLabel39);
            this.ultraExpandableGroupBoxPanel11.Controls.Add(this.ultraLabel40);
            this.ultraExpandableGroupBoxPanel11.Controls.Add(this.ultraLabel41);
            this.ultraExpandableGroupBoxPanel11.Controls.Add(this.ultraLabel42);
            this.ultraExpandableGroupBoxPanel11.Controls.Add(this.ultraLabel43);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel11, A.ZT.L(51370));
            this.ultraExpandableGroupBoxPanel11.Name = A.ZT.L(51370);
            // 
            // ultraLabel39
            // 
            resources.ApplyResources(this.ultraLabel39, A.ZT.L(51429));
            this.ultraLabel39.Name = A.ZT.L(51429);
            // 
            // ultraLabel40
            // 
            resources.ApplyResources(this.ultraLabel40, A.ZT.L(51454));
            this.ultraLabel40.Name = A.ZT.L(51454);
            // 
            // ultraLabel41
            // 
            resources.ApplyResources(this.ultraLabel41, A.ZT.L(51479));
            this.ultraLabel41.Name = A.ZT.L(51479);
            // 
            // ultraLabel42
            // 
            resources.ApplyResources(this.ultraLabel42, A.ZT.L(51504));
            this.ultraLabel42.Name = A.ZT.L(51504);
            // 
            // ultraLabel43
            // 
            resources.ApplyResources(this.ultraLabel43, A.ZT.L(51529));
            this.ultraLabel43.Name = A.ZT.L(51529);
            // 
            // ultraExpandableGroupBoxPanel12
            // 
            this.ultraExpandableGroupBoxPanel12.Controls.Add(this.numericEditor21);
            this.ultraExpandableGroupBoxPanel12.Controls.Add(this.ultraGroupBox9);
            this.ultraExpandableGroupBoxPanel12.Controls.Add(this.ultraButton16);
            this.ultraExpandableGroupBoxPanel12.Controls.Add(this.ultraButton17);
            this.ultraExpandableGroupBoxPanel12.Controls.Add(this.ultraLabel45);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel12, A.ZT.L(51554));
            this.ultraExpandableGroupBoxPanel12.Name = A.ZT.L(51554);
            // 
            // numericEditor21
            // 
            this.numericEditor21.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor21.LabelWidth = 40;
            resources.ApplyResources(this.numericEditor21, A.ZT.L(51613));
            this.numericEditor21.MaxValue = 10000d;
            this.numericEditor21.Name = A.ZT.L(51613);
            this.numericEditor21.Value = 1d;
            this.numericEditor21.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            // 
            // ultraGroupBox9
            // 
            this.ultraGroupBox9.Controls.Add(this.ultraLabel44);
            this.ultraGroupBox9.Controls.Add(this.ultraOptionSet4);
            this.ultraGroupBox9.Controls.Add(this.ultraCheckEditor20);
            this.ultraGroupBox9.HeaderBorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ultraGroupBox9.HeaderPosition = Infragistics.Win.Misc.GroupBoxHeaderPosition.TopOnBorder;
            resources.ApplyResources(this.ultraGroupBox9, A.ZT.L(40502));
            this.ultraGroupBox9.Name = A.ZT.L(40502);
            // 
            // ultraLabel44
            // 
            resources.ApplyResources(this.ultraLabel44, A.ZT.L(43619));
            this.ultraLabel44.Name = A.ZT.L(43619);
            // 
            // ultraOptionSet4
            // 
            this.ultraOptionSet4.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem13.DataValue = A.ZT.L(46282);
            resources.ApplyResources(valueListItem13, A.ZT.L(51642));
            valueListItem13.ForceApplyResources = "";
            valueListItem14.DataValue = A.ZT.L(41806);
            resources.ApplyResources(valueListItem14, A.ZT.L(51673));
            valueListItem14.ForceApplyResources = "";
            valueListItem15.DataValue = A.ZT.L(41864);
            resources.ApplyResources(valueListItem15, A.ZT.L(51704));
            valueListItem15.ForceApplyResources = "";
            this.ultraOptionSet4.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem13,
            valueListItem14,
            valueListItem15});
            resources.ApplyResources(this.ultraOptionSet4, A.ZT.L(51735));
            this.ultraOptionSet4.Name = A.ZT.L(51735);
            // 
            // ultraCheckEditor20
            // 
            resources.ApplyResources(this.ultraCheckEditor20, A.ZT.L(43153));
            this.ultraCheckEditor20.Name = A.ZT.L(43153);
            // 
            // ultraButton16
            // 
            resources.ApplyResources(this.ultraButton16, A.ZT.L(42970));
            this.ultraButton16.Name = A.ZT.L(42970);
            // 
            // ultraButton17
            // 
            resources.ApplyResources(this.ultraButton17, A.ZT.L(51766));
            this.ultraButton17.Name = A.ZT.L(51766);
            // 
            // ultraLabel45
            // 
            resources.ApplyResources(appearance46, A.ZT.L(51791));
            this.ultraLabel45.Appearance = appearance46;
            resources.ApplyResources(this.ultraLabel45, A.ZT.L(43596));
            this.ultraLabel45.Name = A.ZT.L(43596);
            // 
            // ultraExpandableGroupBoxPanel13
            // 
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraCheckEditor21);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraButton18);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraCheckEditor22);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraCheckEditor23);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraLabel46);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.numericEditor22);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraLabel47);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraLabel48);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraTrackBar3);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraLabel49);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraComboEditor2);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraCheckEditor24);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraCheckEditor25);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraCheckEditor26);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraCheckEditor27);
            this.ultraExpandableGroupBoxPanel13.Controls.Add(this.ultraCheckEditor28);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel13, A.ZT.L(51816));
            this.ultraExpandableGroupBoxPanel13.Name = A.ZT.L(51816);
            // 
            // ultraCheckEditor21
            // 
            resources.ApplyResources(this.ultraCheckEditor21, A.ZT.L(51877));
            this.ultraCheckEditor21.Name = A.ZT.L(51877);
            // 
            // ultraButton18
            // 
            resources.ApplyResources(this.ultraButton18, A.ZT.L(51912));
            appearance47.BackColor = System.Drawing.Color.Transparent;
            appearance47.BackColorDisabled = System.Drawing.Color.Transparent;
            this.ultraButton18.Appearance = appearance47;
            this.ultraButton18.Name = A.ZT.L(51912);
            // 
            // ultraCheckEditor22
            // 
            resources.ApplyResources(this.ultraCheckEditor22, A.ZT.L(51937));
            this.ultraCheckEditor22.Name = A.ZT.L(51937);
            // 
            // ultraCheckEditor23
            // 
            resources.ApplyResources(this.ultraCheckEditor23, A.ZT.L(51972));
            this.ultraCheckEditor23.Name = A.ZT.L(51972);
            // 
            // ultraLabel46
            // 
            resources.ApplyResources(appearance48, A.ZT.L(52007));
            this.ultraLabel46.Appearance = appearance48;
            resources.ApplyResources(this.ultraLabel46, A.ZT.L(52032));
            this.ultraLabel46.Name = A.ZT.L(52032);
            // 
            // numericEditor22
            // 
            this.numericEditor22.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor22.DecimalPlaces = 2;
            this.numericEditor22.LabelWidth = 40;
            resources.ApplyResources(this.numericEditor22, A.ZT.L(52055));
            this.numericEditor22.MaxValue = 10d;
            this.numericEditor22.Name = A.ZT.L(52055);
            this.numericEditor22.Value = 1d;
            // 
            // ultraLabel47
            // 
            resources.ApplyResources(appearance49, A.ZT.L(52084));
            this.ultraLabel47.Appearance = appearance49;
            resources.ApplyResources(this.ultraLabel47, A.ZT.L(42822));
            this.ultraLabel47.Name = A.ZT.L(42822);
            // 
            // ultraLabel48
            // 
            resources.ApplyResources(appearance50, A.ZT.L(52109));
            this.ultraLabel48.Appearance = appearance50;
            resources.ApplyResources(this.ultraLabel48, A.ZT.L(52134));
            this.ultraLabel48.Name = A.ZT.L(52134);
            // 
            // ultraTrackBar3
            // 
            resources.ApplyResources(this.ultraTrackBar3, A.ZT.L(52159));
            this.ultraTrackBar3.MaxValue = 100;
            this.ultraTrackBar3.MinValue = 10;
            this.ultraTrackBar3.Name = A.ZT.L(52159);
            this.ultraTrackBar3.Value = 10;
            this.ultraTrackBar3.ValueObject = 10;
            // 
            // ultraLabel49
            // 
            resources.ApplyResources(appearance51, A.ZT.L(52188));
            this.ultraLabel49.Appearance = appearance51;
            resources.ApplyResources(this.ultraLabel49, A.ZT.L(52213));
            this.ultraLabel49.Name = A.ZT.L(52213);
            // 
            // ultraComboEditor2
            // 
            resources.ApplyResources(this.ultraComboEditor2, A.ZT.L(52238));
            this.ultraComboEditor2.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007;
            valueListItem16.DataValue = A.ZT.L(41748);
            resources.ApplyResources(valueListItem16, A.ZT.L(52273));
            valueListItem16.ForceApplyResources = "";
            valueListItem17.DataValue = A.ZT.L(41806);
            resources.ApplyResources(valueListItem17, A.ZT.L(52304));
            valueListItem17.ForceApplyResources = "";
            valueListItem18.DataValue = A.ZT.L(41864);
            resources.ApplyResources(valueListItem18, A.ZT.L(52335));
            valueListItem18.ForceApplyResources = "";
            valueListItem19.DataValue = A.ZT.L(41922);
            resources.ApplyResources(valueListItem19, A.ZT.L(52366));
            valueListItem19.ForceApplyResources = "";
            this.ultraComboEditor2.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem16,
            valueListItem17,
            valueListItem18,
            valueListItem19});
            this.ultraComboEditor2.Name = A.ZT.L(52238);
            // 
            // ultraCheckEditor24
            // 
            resources.ApplyResources(this.ultraCheckEditor24, A.ZT.L(52397));
            this.ultraCheckEditor24.Name = A.ZT.L(52397);
            // 
            // ultraCheckEditor25
            // 
            resources.ApplyResources(this.ultraCheckEditor25, A.ZT.L(52432));
            this.ultraCheckEditor25.Name = A.ZT.L(52432);
            // 
            // ultraCheckEditor26
            // 
            resources.ApplyResources(this.ultraCheckEditor26, A.ZT.L(52467));
            this.ultraCheckEditor26.Name = A.ZT.L(52467);
            // 
            // ultraCheckEditor27
            // 
            resources.ApplyResources(this.ultraCheckEditor27, A.ZT.L(52502));
            this.ultraCheckEditor27.Name = A.ZT.L(52502);
            // 
            // ultraCheckEditor28
            // 
            resources.ApplyResources(this.ultraCheckEditor28, A.ZT.L(52537));
            this.ultraCheckEditor28.Name = A.ZT.L(52537);
            // 
            // ultraExpandableGroupBoxPanel14
            // 
            this.ultraExpandableGroupBoxPanel14.Controls.Add(this.numericEditor23);
            this.ultraExpandableGroupBoxPanel14.Controls.Add(this.ultraLabel50);
            this.ultraExpandableGroupBoxPanel14.Controls.Add(this.ultraCheckEditor29);
            this.ultraExpandableGroupBoxPanel14.Controls.Add(this.ultraTrackBar4);
            this.ultraExpandableGroupBoxPanel14.Controls.Add(this.ultraCheckEditor30);
            this.ultraExpandableGroupBoxPanel14.Controls.Add(this.numericEditor24);
            this.ultraExpandableGroupBoxPanel14.Controls.Add(this.ultraCheckEditor31);
            this.ultraExpandableGroupBoxPanel14.Controls.Add(this.ultraLabel51);
            this.ultraExpandableGroupBoxPanel14.Controls.Add(this.ultraLabel52);
            resources.ApplyResources(this.ultraExpandableGroupBoxPanel14, A.ZT.L(52572));
            this.ultraExpandableGroupBoxPanel14.Name = A.ZT.L(52572);
            // 
            // numericEditor23
            // 
            this.numericEditor23.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor23.DecimalPlaces = 0;
            this.numericEditor23.LabelWidth = 40;
            resources.ApplyResources(this.numericEditor23, A.ZT.L(52633));
            this.numericEditor23.MaxValue = 10d;
            this.numericEditor23.Name = A.ZT.L(52633);
            this.numericEditor23.Value = 1d;
            this.numericEditor23.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
            // 
            // ultraLabel50
            // 
            resources.ApplyResources(appearance52, A.ZT.L(52662));
            this.ultraLabel50.Appearance = appearance52;
            resources.ApplyResources(this.ultraLabel50, A.ZT.L(52687));
            this.ultraLabel50.Name = A.ZT.L(52687);
            // 
            // ultraCheckEditor29
            // 
            resources.ApplyResources(this.ultraCheckEditor29, A.ZT.L(52712));
            this.ultraCheckEditor29.Name = A.ZT.L(52712);
            // 
            // ultraTrackBar4
            // 
            resources.ApplyResources(this.ultraTrackBar4, A.ZT.L(52749));
            this.ultraTrackBar4.MaxValue = 100;
            this.ultraTrackBar4.MinValue = 10;
            this.ultraTrackBar4.Name = A.ZT.L(52749);
            this.ultraTrackBar4.Value = 10;
            this.ultraTrackBar4.ValueObject = 10;
            // 
            // ultraCheckEditor30
            // 
            resources.ApplyResources(this.ultraCheckEditor30, A.ZT.L(52778));
            this.ultraCheckEditor30.Name = A.ZT.L(52778);
            // 
            // numericEditor24
            // 
            this.numericEditor24.BackColor = System.Drawing.Color.Transparent;
            this.numericEditor24.DecimalPlaces = 0;
            this.numericEditor24.LabelWidth = 40;
            resources.ApplyResources(this.numericEditor24, A.ZT.L(52815));
            this.numericEditor24.MaxValue = 50d;
            this.numericEditor24.Name = A.ZT.L(52815);
            this.numericEditor24.Value = 10d;
            // 
            // ultraCheckEditor31
            // 
            resources.ApplyResources(this.ultraCheckEditor31, A.ZT.L(52844));
            this.ultraCheckEditor31.Name = A.ZT.L(52844);
            // 
            // ultraLabel51
            // 
            resources.ApplyResources(appearance53, A.ZT.L(52881));
            this.ultraLabel51.Appearance = appearance53;
            resources.ApplyResources(this.ultraLabel51, A.ZT.L(52906));
            this.ultraLabel51.Name = A.ZT.L(52906);
            // 
            // ultraLabel52
            // 
            resources.ApplyResources(appearance54, A.ZT.L(52931));
            this.ultraLabel52.Appearance = appearance54;
            resources.ApplyResources(this.ultraLabel52, A.ZT.L(52956));
            this.ultraLabel52.Name = A.ZT.L(52956);
            // 
            // listLabel1
            // 
            this.listLabel1.AutoPrinterSettingsStream = null;
            this.listLabel1.AutoProjectStream = null;
            this.listLabel1.DataBindingMode = evrilix.ListLabel14.DataBindingMode.DelayLoad;
            this.listLabel1.DrilldownAvailable = true;
            this.listLabel1.EMFResolution = 100;
            this.listLabel1.FileRepository = null;
            this.listLabel1.GenericMaximumRecordCount = -1;
            this.listLabel1.LockNextChar = 8288;
            this.listLabel1.MaxRTFVersion = 65280;
            this.listLabel1.PhantomSpace = 8203;
            this.listLabel1.PreviewControl = null;
            this.listLabel1.Printerless = false;
            this.listLabel1.Unit = evrilix.ListLabel14.LlUnits.SystemDefault;
            this.listLabel1.UseHardwareCopiesForLabels = false;
            this.listLabel1.UseTableSchemaForDesignMode = false;
            // 
            // toolTip2
            // 
            this.toolTip2.ToolTipTitle = A.ZT.L(52981);
            // 
            // PsiThermMainCrtl
            // 
            resources.ApplyResources(this, A.ZT.L(40354));
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.ultraPanel1);
            this.Name = A.ZT.L(53004);
            this.ultraPanel1.ClientArea.ResumeLayout(false);
            this.ultraPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox1)).EndInit();
            this.ultraExpandableGroupBox1.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel1.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).EndInit();
            this.ultraGroupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSet1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox2)).EndInit();
            this.ultraExpandableGroupBox2.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox2)).EndInit();
            this.ultraGroupBox2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox3)).EndInit();
            this.ultraExpandableGroupBox3.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox3)).EndInit();
            this.ultraGroupBox3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox4)).EndInit();
            this.ultraGroupBox4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox5)).EndInit();
            this.ultraGroupBox5.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor7)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox6)).EndInit();
            this.ultraGroupBox6.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor8)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor9)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor10)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox4)).EndInit();
            this.ultraExpandableGroupBox4.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox5)).EndInit();
            this.ultraExpandableGroupBox5.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel5.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor11)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor12)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTrackBar1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor13)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox6)).EndInit();
            this.ultraExpandableGroupBox6.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel6.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel6.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor7)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor8)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor9)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor10)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor11)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor12)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor13)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor14)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTrackBar2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraComboEditor1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor14)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor15)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor16)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor17)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor18)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox7)).EndInit();
            this.ultraExpandableGroupBox7.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel7.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox7)).EndInit();
            this.ultraGroupBox7.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor15)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSet2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox8)).EndInit();
            this.ultraGroupBox8.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor19)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSet3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox8)).EndInit();
            this.ultraExpandableGroupBox8.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel8.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel8.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor16)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor17)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor18)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor19)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor20)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraRadioButton1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraRadioButtonGroupManager1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraRadioButton2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraRadioButton3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox9)).EndInit();
            this.ultraExpandableGroupBox9.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel9.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel9.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraExpandableGroupBox10)).EndInit();
            this.ultraExpandableGroupBox10.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel10.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel10.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTextEditor7)).EndInit();
            this.ultraExpandableGroupBoxPanel11.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel12.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor21)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox9)).EndInit();
            this.ultraGroupBox9.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraOptionSet4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor20)).EndInit();
            this.ultraExpandableGroupBoxPanel13.ResumeLayout(false);
            this.ultraExpandableGroupBoxPanel13.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor21)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor22)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor23)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor22)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTrackBar3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraComboEditor2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor24)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor25)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor26)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor27)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor28)).EndInit();
            this.ultraExpandableGroupBoxPanel14.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor23)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor29)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraTrackBar4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor30)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericEditor24)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraCheckEditor31)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Owns the two tooltips, the List &amp; Label component and the radio button group
        /// manager, because they are constructed with this container; disposing it disposes them
        /// too.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private Infragistics.Win.Misc.UltraPanel ultraPanel1;
        private System.Windows.Forms.Button button1;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox1;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel1;
        private Infragistics.Win.Misc.UltraLabel ultraLabel1;
        /// <summary>
        /// Four decimals, at most 10, starting at 1.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor1;
        private System.Windows.Forms.CheckBox checkBox1;
        /// <summary>
        /// Accepts up to 10000 and starts at 1. Enter and Leave are handled separately from
        /// ValueChanged.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor2;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox1;
        private Infragistics.Win.Misc.UltraLabel ultraLabel2;
        /// <summary>
        /// ValueChanged and Click are both wired, to OnCalculationOptionClicked and OnOptionClicked, and
        /// ultraCheckEditor1 uses the same pair. One user click can therefore reach both handlers.
        /// </summary>
        private Infragistics.Win.UltraWinEditors.UltraOptionSet ultraOptionSet1;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor1;
        private Infragistics.Win.Misc.UltraButton ultraButton1;
        private Infragistics.Win.Misc.UltraButton ultraButton2;
        private Infragistics.Win.Misc.UltraLabel ultraLabel3;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox2;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel2;
        private Infragistics.Win.Misc.UltraButton ultraButton3;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox2;
        private Infragistics.Win.Misc.UltraButton ultraButton4;
        private Infragistics.Win.Misc.UltraLabel ultraLabel4;
        private Infragistics.Win.Misc.UltraButton ultraButton5;
        private Infragistics.Win.Misc.UltraButton ultraButton6;
        private Infragistics.Win.Misc.UltraButton ultraButton7;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox3;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel3;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox3;
        private Infragistics.Win.Misc.UltraLabel ultraLabel5;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor3;
        private Infragistics.Win.Misc.UltraLabel ultraLabel6;
        private Infragistics.Win.Misc.UltraLabel ultraLabel7;
        /// <summary>
        /// Read-only with a range of -10000 to 10000 and no change handler; it only displays a
        /// value set from code.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor4;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox4;
        private Infragistics.Win.Misc.UltraLabel ultraLabel8;
        /// <summary>
        /// Read-only, yet it still raises OnFRsiAutoCheckChanged, so values written from code reach the
        /// same handler as the check boxes in its section.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor5;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox5;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor2;
        private Infragistics.Win.Misc.UltraLabel ultraLabel9;
        private Infragistics.Win.Misc.UltraLabel ultraLabel10;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor6;
        private Infragistics.Win.Misc.UltraLabel ultraLabel11;
        private Infragistics.Win.Misc.UltraLabel ultraLabel12;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor7;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox6;
        private Infragistics.Win.Misc.UltraLabel ultraLabel13;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor8;
        private Infragistics.Win.Misc.UltraLabel ultraLabel14;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor9;
        private Infragistics.Win.Misc.UltraLabel ultraLabel15;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor10;
        private Infragistics.Win.Misc.UltraLabel ultraLabel16;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor3;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox4;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel4;
        private Infragistics.Win.Misc.UltraButton ultraButton8;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox5;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel5;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor11;
        private Infragistics.Win.Misc.UltraLabel ultraLabel17;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor12;
        private Infragistics.Win.Misc.UltraLabel ultraLabel18;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor4;
        /// <summary>
        /// Range is 10 to 100, starting at 10. ultraTrackBar2 uses the same range and the same
        /// handlers. ValueChanged fires during a drag, and MouseUp fires once when it ends.
        /// </summary>
        private Infragistics.Win.UltraWinEditors.UltraTrackBar ultraTrackBar1;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor5;
        /// <summary>
        /// Whole numbers only, at most 50, starting at 10.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor13;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor6;
        private Infragistics.Win.Misc.UltraLabel ultraLabel19;
        private Infragistics.Win.Misc.UltraLabel ultraLabel20;
        /// <summary>
        /// The only expandable section not collapsed at start, and at 600 the tallest. All sections
        /// are 375 wide, and the outer panel scrolls automatically when they overflow.
        /// </summary>
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox6;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel6;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor7;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor8;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor9;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor10;
        private Infragistics.Win.Misc.UltraButton ultraButton9;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor11;
        private Infragistics.Win.Misc.UltraButton ultraButton10;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor12;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor13;
        private Infragistics.Win.Misc.UltraLabel ultraLabel21;
        /// <summary>
        /// Both ValueChanging and ValueChanged go to the same handler, so it runs while the user is
        /// still editing as well as on commit. The handler must tolerate being called several times
        /// for one edit.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor14;
        private Infragistics.Win.Misc.UltraLabel ultraLabel22;
        private Infragistics.Win.Misc.UltraLabel ultraLabel23;
        private Infragistics.Win.UltraWinEditors.UltraTrackBar ultraTrackBar2;
        private Infragistics.Win.Misc.UltraLabel ultraLabel24;
        /// <summary>
        /// SelectionChanged feeds OnCalculationOptionClicked, the handler shared with many check boxes. Its
        /// four items reuse data values that ultraOptionSet1 also uses.
        /// </summary>
        private Infragistics.Win.UltraWinEditors.UltraComboEditor ultraComboEditor1;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor14;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor15;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor16;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor17;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor18;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox7;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel7;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox7;
        private Infragistics.Win.Misc.UltraButton ultraButton11;
        private Infragistics.Win.Misc.UltraLabel ultraLabel25;
        /// <summary>
        /// Read-only, but its ValueChanged handler still fires when code writes to it.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor15;
        private Infragistics.Win.Misc.UltraLabel ultraLabel26;
        private Infragistics.Win.UltraWinEditors.UltraOptionSet ultraOptionSet2;
        private Infragistics.Win.Misc.UltraButton ultraButton12;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox8;
        /// <summary>
        /// Wired to CheckedChanged and MouseClick, so one click can run both handlers.
        /// </summary>
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor19;
        private Infragistics.Win.Misc.UltraLabel ultraLabel27;
        private Infragistics.Win.UltraWinEditors.UltraOptionSet ultraOptionSet3;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox8;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel8;
        private Infragistics.Win.Misc.UltraButton ultraButton13;
        private Infragistics.Win.Misc.UltraButton ultraButton14;
        private Infragistics.Win.Misc.UltraLabel ultraLabel28;
        /// <summary>
        /// Range is -1000 to 1000 with two decimals. numericEditor17 to 19 share this range and
        /// OnValueChanged, starting at 0.08, -1.5, 0.12 and 0.04.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor16;
        private Infragistics.Win.Misc.UltraLabel ultraLabel29;
        private Infragistics.Win.Misc.UltraLabel ultraLabel30;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor17;
        private Infragistics.Win.Misc.UltraLabel ultraLabel31;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor ultraTextEditor1;
        private Infragistics.Win.Misc.UltraLabel ultraLabel32;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor18;
        private Infragistics.Win.Misc.UltraLabel ultraLabel33;
        private Infragistics.Win.Misc.UltraLabel ultraLabel34;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor19;
        private Infragistics.Win.Misc.UltraLabel ultraLabel35;
        private Infragistics.Win.Misc.UltraButton ultraButton15;
        /// <summary>
        /// Whole numbers only, at most 1000, starting at 219. It feeds OnValueChanged like
        /// the other curve inputs in its section.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor20;
        private Infragistics.Win.Misc.UltraLabel ultraLabel36;
        private Infragistics.Win.UltraWinEditors.UltraRadioButton ultraRadioButton1;
        /// <summary>
        /// Groups ultraRadioButton1 to 3 so that only one is checked at a time. All three share
        /// OnValueChanged, which therefore also runs for the button being unchecked.
        /// </summary>
        private Infragistics.Win.UltraWinEditors.UltraRadioButtonGroupManager ultraRadioButtonGroupManager1;
        private Infragistics.Win.UltraWinEditors.UltraRadioButton ultraRadioButton2;
        private Infragistics.Win.UltraWinEditors.UltraRadioButton ultraRadioButton3;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox9;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel9;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor ultraTextEditor2;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor ultraTextEditor3;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor ultraTextEditor4;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor ultraTextEditor5;
        private Infragistics.Win.Misc.UltraExpandableGroupBox ultraExpandableGroupBox10;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel10;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor ultraTextEditor6;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor ultraTextEditor7;
        private Infragistics.Win.Misc.UltraLabel ultraLabel37;
        private Infragistics.Win.Misc.UltraLabel ultraLabel38;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel11;
        private Infragistics.Win.Misc.UltraLabel ultraLabel39;
        private Infragistics.Win.Misc.UltraLabel ultraLabel40;
        private Infragistics.Win.Misc.UltraLabel ultraLabel41;
        private Infragistics.Win.Misc.UltraLabel ultraLabel42;
        private Infragistics.Win.Misc.UltraLabel ultraLabel43;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel12;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor21;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox9;
        private Infragistics.Win.Misc.UltraLabel ultraLabel44;
        private Infragistics.Win.UltraWinEditors.UltraOptionSet ultraOptionSet4;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor20;
        private Infragistics.Win.Misc.UltraButton ultraButton16;
        private Infragistics.Win.Misc.UltraButton ultraButton17;
        private Infragistics.Win.Misc.UltraLabel ultraLabel45;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel13;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor21;
        private Infragistics.Win.Misc.UltraButton ultraButton18;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor22;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor23;
        private Infragistics.Win.Misc.UltraLabel ultraLabel46;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor22;
        private Infragistics.Win.Misc.UltraLabel ultraLabel47;
        private Infragistics.Win.Misc.UltraLabel ultraLabel48;
        private Infragistics.Win.UltraWinEditors.UltraTrackBar ultraTrackBar3;
        private Infragistics.Win.Misc.UltraLabel ultraLabel49;
        private Infragistics.Win.UltraWinEditors.UltraComboEditor ultraComboEditor2;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor24;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor25;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor26;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor27;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor28;
        private Infragistics.Win.Misc.UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel14;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor23;
        private Infragistics.Win.Misc.UltraLabel ultraLabel50;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor29;
        private Infragistics.Win.UltraWinEditors.UltraTrackBar ultraTrackBar4;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor30;
        private Torvolio.CyGUI.Controls.NumericEditor numericEditor24;
        private Infragistics.Win.UltraWinEditors.UltraCheckEditor ultraCheckEditor31;
        private Infragistics.Win.Misc.UltraLabel ultraLabel51;
        private Infragistics.Win.Misc.UltraLabel ultraLabel52;
        private System.Windows.Forms.ToolTip toolTip1;
        /// <summary>
        /// Delay-load binding with no preset project or printer stream. GenericMaximumRecordCount
        /// of -1 is passed to the component as set here.
        /// </summary>
        internal evrilix.ListLabel14.ListLabel listLabel1;
        private System.Windows.Forms.ToolTip toolTip2;
    }
}
