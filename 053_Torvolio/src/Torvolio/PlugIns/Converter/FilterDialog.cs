/*
 * Shows a dialog where the user picks a file-name filter and which kinds of drive to search, and
 * returns the choice as a semicolon-separated wildcard string plus three drive flags. When the
 * dialog's InitDialog event fires, the check boxes, the custom rule list and the filter combo are
 * filled from Converter.Settings and from the loadable 3D file types in IOManager. FinishedDialog
 * writes the custom rule list back and persists it. Custom rules are stored as "name (pattern)"
 * strings, and Wildcards, the edit handler and CheckAndUncheckNewListObject all depend on that
 * shape: they split at the first "(" and drop ")". FilterEditRuleDialog is opened modally to
 * create or change one rule.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using System.Collections;

using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.Misc;

namespace Torvolio.PlugIns.Converter
{
    /// <summary>
    /// Dialog for the file filter and the search locations.
    /// </summary>
    public class FilterDialog : CyDialog
    {

        #region Member

        /// <summary>
        /// Holds the designer entries plus one entry per loadable 3D file type added at init; its
        /// Text decides which branch of Wildcards applies and whether the custom group is enabled.
        /// </summary>
        private UltraComboEditor cmbFilter;
        private UltraGroupBox grpFilter;
        /// <summary>
        /// Each entry is a "name (pattern)" string, and the checked entries form the wildcard list
        /// when the custom filter is chosen. The list is sorted, so the index of an entry can
        /// change after any add or edit.
        /// </summary>
        private CheckedListBox clstCustomFilter;
        private UltraCheckEditor chkFilterEnabled;
        private UltraButton btnAddFilterExtension;
        private UltraButton btnRemoveExtension;
        private UltraGroupBox grpCustomFilter;

        private UltraGroupBox grpSearchLocations;
        private UltraCheckEditor chkRemoteDrives;
        private UltraCheckEditor chkLocalDrives;
        private UltraCheckEditor chkRemovableDrives;
        private ContextMenu cmnuCustomFilter;
        private MenuItem cmnuCustomRuleNew;
        private MenuItem cmnuCustomFilterEdit;
        private MenuItem menuItem4;
        private MenuItem cmnuCustomFilterRemove;
        private MenuItem cmnuCustomFilterRemoveLine;
        private MenuItem cmnuCustomFilterRemoveCheckedLines;
        private MenuItem cmnuCustomFilterRemoveUncheckedLines;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #endregion

        #region ConstructorDestructor

        /// <summary>
        /// Constructor for FilterDialog.
        /// </summary>
        public FilterDialog()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // Selects the first designer entry so the combo has a value before InitDialog replaces
            // the text with the stored filter name.
            cmbFilter.SelectedIndex = 0;
        }

        /// <summary>
        /// Releases the resources that are used.
        /// </summary>
        /// <param name="disposing">Specifies whether the managed resources are 
        /// released.</param>
        protected override void Dispose( bool disposing )
        {
            // Managed components are released only when called with disposing true; the base class
            // runs in both cases.
            if( disposing )
            {
                if(components != null)
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

        #endregion

        #region UserCode

        /// <summary>
        /// Builds the wildcard string from the current combo text. A disabled filter gives "*.*".
        /// Text containing "Eigener Filter" joins the patterns of all checked custom entries with
        /// ";", and the result is empty if none is checked. Text containing "3D-Objekte" joins
        /// every extension of every loadable 3D type. Any other text yields the part inside its
        /// parentheses.
        /// </summary>
        public string Wildcards
        {
            get
            {
                if ( FilterActive ) 
                {
                    if ( cmbFilter.Text.IndexOf( "Eigener Filter") != -1 )
                    {
                        string wildcard = "";
                        for ( int i = 0; i < clstCustomFilter.Items.Count; i++ ) 
                        {
                            if ( clstCustomFilter.GetItemChecked( i ) )
                            {
                                // For example, "Meshes (*.obj;*.stl)" becomes "*.obj;*.stl": the
                                // text after the first "(" is trimmed and every ")" is removed.
                                string filterLine = clstCustomFilter.Items[i].ToString(); 
                                int index = filterLine.IndexOf( "(" );
                                filterLine = filterLine.Substring( index + 1 ).Trim();
                                filterLine = filterLine.Replace( ")", "" );
                                // The separator goes only between patterns, so two checked entries
                                // "*.a" and "*.b" give "*.a;*.b".
                                if ( wildcard != string.Empty ) 
                                {
                                    wildcard = wildcard + ";" + filterLine; 
                                }
                                else 
                                {
                                    wildcard = filterLine;
                                }
                            }
                        }
                        return wildcard;
                    }
                    else if ( cmbFilter.Text.IndexOf( "3D-Objekte" ) != -1 )
                    {
                        // Each extension is appended and followed by ";*", and the trailing two
                        // characters are cut at the end. With extensions .x and .y the string
                        // grows to "*.x;*", then "*.x;*.y;*", and is returned as "*.x;*.y".
                        string _filter = "*";
                        foreach ( IFileTypeDescription fileTypeDescription in IOManager.IORegistry[CyFileType.TORVOLIO3D].LoadableFileTypes )
                        {
                            FileTypeDescription fileTypeD = fileTypeDescription as FileTypeDescription;
                            for ( int i = 0; i < fileTypeD.Extensions.Length; i++ ) 
                            {
                                _filter += fileTypeD.Extensions[i];
                                _filter += ";*";
                            }
                        }
                        return _filter.Remove( _filter.Length - 2 , 2 );
                    }
                    else
                    {
                        // The file type entries added at init carry their pattern in parentheses,
                        // so the same parse as for custom entries applies.
                        string filterLine = cmbFilter.Text;
                        int index = filterLine.IndexOf("(");
                        filterLine = filterLine.Substring(index + 1).Trim();
                        filterLine = filterLine.Replace(")", "");
                        return filterLine;
                    }
                }
                else
                {
                    return "*.*";
                }
            }
        }

        /// <summary>
        /// The order is local, removable, remote, which matches the order of the settings keys read
        /// at init.
        /// </summary>
        public bool[]  Drives
        {
            get { return new bool[] { chkLocalDrives.Checked, chkRemovableDrives.Checked, chkRemoteDrives.Checked }; }
        }

        public bool FilterActive
        {
            get { return chkFilterEnabled.Checked; }
        }

        public string FilterName 
        {
            get 
            { return cmbFilter.Text; }
        }

        /// <summary>
        /// Offers the same action as the add button.
        /// </summary>
        private void cmnuCustomRuleNew_Click( object sender, EventArgs e )
        {
			btnAddFilterExtension_Click( sender, e );
        }

        /// <summary>
        /// Splits the selected entry back into name and pattern to prefill the rule dialog; for
        /// example, "Meshes (*.obj)" gives the name "Meshes" and the pattern "*.obj". On OK the
        /// entry at the selected index is replaced and checked.
        /// </summary>
        private void cmnuCustomFilterEdit_Click( object sender, EventArgs e )
        {
            using ( FilterEditRuleDialog filterEditRuleDialog = new FilterEditRuleDialog() )
            {
                string selectedText = (string) clstCustomFilter.SelectedItem;
                if ( selectedText == null )
                {
                    return;
                }
                int index = selectedText.IndexOf( "(" );
                filterEditRuleDialog.RuleName = selectedText.Substring( 0, index ).Trim();
                filterEditRuleDialog.RuleExtension = selectedText.Substring( index + 1 ).Trim();
                filterEditRuleDialog.RuleExtension = filterEditRuleDialog.RuleExtension.Replace( ")", "" );
                filterEditRuleDialog.ShowDialog();
                if ( filterEditRuleDialog.DialogResult == DialogResult.OK ) 
                {
                    CheckAndUncheckNewListObject( clstCustomFilter.SelectedIndex, filterEditRuleDialog.RuleName, filterEditRuleDialog.RuleExtension );
                }
            }
        }

        /// <summary>
        /// Does nothing when no line is selected.
        /// </summary>
        private void cmnuCustomFilterRemoveLine_Click( object sender, EventArgs e )
        {
            if ( clstCustomFilter.SelectedIndex > -1 )
            {
                clstCustomFilter.Items.RemoveAt( clstCustomFilter.SelectedIndex );
            }
        }

        /// <summary>
        /// Matching items are collected first and removed afterwards, because removing inside the
        /// index loop would shift the remaining indexes and skip entries. Nothing changes if the
        /// user answers No.
        /// </summary>
        private void cmnuCustomFilterRemoveCheckedLines_Click( object sender, EventArgs e )
        {
            if ( MessageBox.Show( "Wollen Sie wirklich alle selektierten Zeilen löschen?",
                "Bestätigung", MessageBoxButtons.YesNo, MessageBoxIcon.Question ) == DialogResult.No ) 
            {
                return;
            }

            ArrayList arrayList = new ArrayList();
            for ( int i = 0; i < clstCustomFilter.Items.Count; i++ )
            {
                if ( clstCustomFilter.GetItemChecked( i ) )
                {
                    arrayList.Add( clstCustomFilter.Items[i] );
                }
            }
            foreach ( object item in arrayList )
            {
                clstCustomFilter.Items.Remove( item );
            }
        }

        /// <summary>
        /// Uses the same two-pass removal as for checked lines, with the condition inverted.
        /// </summary>
        private void cmnuCustomFilterRemoveUncheckedLines_Click( object sender, EventArgs e )
        {
            if ( MessageBox.Show( "Wollen Sie wirklich alle nicht selektierten Zeilen löschen?",
                "Bestätigung", MessageBoxButtons.YesNo, MessageBoxIcon.Question ) == DialogResult.No ) 
            {
                return;
            }

            ArrayList arrayList = new ArrayList();
            for ( int i = 0; i < clstCustomFilter.Items.Count; i++ ) 
            {
                if ( ! clstCustomFilter.GetItemChecked( i ) ) 
                {
                    arrayList.Add( clstCustomFilter.Items[i] );
                }
            }
            foreach ( object item in arrayList )
            {
                clstCustomFilter.Items.Remove( item );
            }
        }

        /// <summary>
        /// When no setting exists, local drives default to on, removable and remote drives to off,
        /// and the filter to on.
        /// </summary>
        private void grpWildcards_InitDialog( object sender, CyInitDialogEventArgs e )
        {
            chkLocalDrives.Checked = (bool)Converter.Settings["Drives", "Local", true];
            chkRemovableDrives.Checked = (bool)Converter.Settings["Drives", "Removable", false];
            chkRemoteDrives.Checked = (bool)Converter.Settings["Drives", "Remote", false];
            chkFilterEnabled.Checked = (bool)Converter.Settings["Filter", "Enabled", true];
            bool buildStandardList = false;
            // A stored count above zero replaces the designer list with the saved entries and
            // their check states. A count of zero means nothing was saved, so the list is rebuilt
            // from the file types below, with every entry unchecked.
            int numberOfCustomValues = (int)Converter.Settings["Filter", "NumberOfCustomValues", 0];
            if ( numberOfCustomValues > 0 ) 
            {
                clstCustomFilter.Items.Clear();
                for (int i = 0; i < numberOfCustomValues; i++)
                {
                    clstCustomFilter.Items.Add( Converter.Settings["Filter", "CustomValue" + i.ToString(), ResourceHelper.GetString( "str3DObject" )] );
                    clstCustomFilter.SetItemChecked( i, (bool)Converter.Settings["Filter", "CustomValue" + i.ToString() +"Checked", true] ); 
                }
            }
            else
            {
                buildStandardList = true;
            }

            // Every loadable 3D type is added to the combo regardless of the saved state. Its
            // display text is the description followed by its extensions in parentheses; for
            // example, .x and .y give "(*.x;*.y)".
            foreach ( IFileTypeDescription fileTypeDescription in IOManager.IORegistry[CyFileType.TORVOLIO3D].LoadableFileTypes )
            {
                FileTypeDescription fileTypeD = fileTypeDescription as FileTypeDescription;

                string extensions = "(*";
                for (int i = 0; i < fileTypeD.Extensions.Length; i++ )
                {
                    extensions += fileTypeD.Extensions[i];
                    if ( i < ( fileTypeD.Extensions.Length - 1 ) )
                    {
                        extensions += ";*";
                    }
                    else 
                    {
                        extensions += ")";
                    }
                }

                cmbFilter.Items.Add( fileTypeD, fileTypeD.Description + extensions );
                if ( buildStandardList )
                {
                    clstCustomFilter.Items.Add( fileTypeD.Description + extensions );
                }
            }

            // Restores the last selected filter name only after the type entries have been added
            // to the combo.
            cmbFilter.Text = (string)Converter.Settings["Filter", "Name", ResourceHelper.GetString( "strAll3DObjects" ) ];
        }

        /// <summary>
        /// Saves the count first and then each entry and its check state under indexed keys, the
        /// same layout that init reads back. The configuration is then persisted.
        /// </summary>
        private void grpWildcards_FinishedDialog( object sender, CyFinishDialogEventArgs e )
        {
            Converter.Settings["Filter", "NumberOfCustomValues"] = clstCustomFilter.Items.Count;
            for ( int i = 0; i < clstCustomFilter.Items.Count; i++ )
            {
                Converter.Settings["Filter", "CustomValue" + i.ToString()] = clstCustomFilter.Items[i];
                Converter.Settings["Filter", "CustomValue" + i.ToString() + "Checked"] = clstCustomFilter.GetItemChecked( i );
            }

            Converter.Settings.Configuration.PersistChanges();
        }

        /// <summary>
        /// Enabling reruns the combo handler so the custom group matches the current selection;
        /// disabling turns off both the combo and the custom group.
        /// </summary>
        private void chkFilterEnabled_CheckedChanged( object sender, EventArgs e )
        {
            if ( chkFilterEnabled.Checked )
            {
                cmbFilter.Enabled = true;
                cmbFilters_ValueChanged( sender, e );
            }
            else 
            {
                cmbFilter.Enabled = false;
                grpCustomFilter.Enabled = false;
            }
        }

        /// <summary>
        /// Only text containing "Eigener Filter" enables the custom group. Text containing "___" is
        /// not kept and the selection is reset to the first entry.
        /// </summary>
        private void cmbFilters_ValueChanged( object sender, EventArgs e )
        {
            
            if ( ( cmbFilter.Text.IndexOf( "Eigener Filter" ) >= 0 ) && ( cmbFilter.Text.Length > 0 ) )
            {
                grpCustomFilter.Enabled = true;
            }
            else if ( ( cmbFilter.Text.IndexOf( "___" ) >= 0 ) && ( cmbFilter.Text.Length > 0 ) )
            {
                cmbFilter.SelectedIndex = 0;
            }
            else
            {
                grpCustomFilter.Enabled = false;
            }
        }

        /// <summary>
        /// Opens the rule dialog empty. On OK the rule is appended, because passing the current
        /// count as the index means a new entry.
        /// </summary>
        private void btnAddFilterExtension_Click( object sender, EventArgs e )
        {
            using ( FilterEditRuleDialog filterEditRuleDialog = new FilterEditRuleDialog() )
            {
                filterEditRuleDialog.ShowDialog();
                if ( filterEditRuleDialog.DialogResult == DialogResult.OK ) 
                {
                    CheckAndUncheckNewListObject( clstCustomFilter.Items.Count, filterEditRuleDialog.RuleName, filterEditRuleDialog.RuleExtension );
                }
            }
        }

        /// <summary>
        /// Erzeugt neue oder ändert vorhandene Listeneinträge im Filer und aktiviert die neuen bzw. geänderten Einträge
        /// </summary>
        /// <param name="index"> Objekt, das verändert werden soll. Falls Wert größer als Anzahl der Objekte. Neuer Eintrag</param>
        /// <param name="name"> Name des neuen Filters</param>
        /// <param name="extension"> Dateierweiterung des neuen Filters</param>
        private void CheckAndUncheckNewListObject( int index, string name, string extension ) 
        {
            // Sorting is turned off so Add appends at the end and the entry is at the passed index
            // when it is checked; turning sorting back on then moves it into order. With 3 entries
            // and index 3, the new item lands at 3, is checked, and is then sorted.
            clstCustomFilter.Sorted = false;
            if ( index >= clstCustomFilter.Items.Count )
            {
                clstCustomFilter.Items.Add( name + " (" + extension + ")" );
            }
            else
            {
                clstCustomFilter.Items[index] = name + " (" + extension + ")";
            }
            clstCustomFilter.SetItemChecked( index, true );
            clstCustomFilter.Sorted = true;
        }

        /// <summary>
        /// Offers the same action as the context menu's remove-line item.
        /// </summary>
        private void btnRemoveExtension_Click( object sender, EventArgs e )
        {
			cmnuCustomFilterRemoveLine_Click( sender, e );
        }

        #endregion

        /// <summary>
        /// Besides the layout, this wires all handlers, including InitDialog and FinishedDialog,
        /// which load and save the settings.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( FilterDialog ) );
            Infragistics.Win.ValueListItem valueListItem6 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem7 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem8 = new Infragistics.Win.ValueListItem();
            this.grpFilter = new Infragistics.Win.Misc.UltraGroupBox();
            this.chkFilterEnabled = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.cmbFilter = new Infragistics.Win.UltraWinEditors.UltraComboEditor();
			this.grpCustomFilter = new Infragistics.Win.Misc.UltraGroupBox();
            this.btnRemoveExtension = new Infragistics.Win.Misc.UltraButton();
            this.btnAddFilterExtension = new Infragistics.Win.Misc.UltraButton();
            this.clstCustomFilter = new System.Windows.Forms.CheckedListBox();
            this.cmnuCustomFilter = new System.Windows.Forms.ContextMenu();
            this.cmnuCustomRuleNew = new System.Windows.Forms.MenuItem();
            this.cmnuCustomFilterEdit = new System.Windows.Forms.MenuItem();
            this.menuItem4 = new System.Windows.Forms.MenuItem();
            this.cmnuCustomFilterRemove = new System.Windows.Forms.MenuItem();
            this.cmnuCustomFilterRemoveLine = new System.Windows.Forms.MenuItem();
            this.cmnuCustomFilterRemoveCheckedLines = new System.Windows.Forms.MenuItem();
            this.cmnuCustomFilterRemoveUncheckedLines = new System.Windows.Forms.MenuItem();
            this.grpSearchLocations = new Infragistics.Win.Misc.UltraGroupBox();
            this.chkRemovableDrives = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.chkRemoteDrives = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.chkLocalDrives = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            ((System.ComponentModel.ISupportInitialize)(this.grpFilter)).BeginInit();
            this.grpFilter.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cmbFilter)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCustomFilter)).BeginInit();
            this.grpCustomFilter.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grpSearchLocations)).BeginInit();
            this.grpSearchLocations.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpFilter
            // 
            this.grpFilter.Controls.Add( this.chkFilterEnabled );
            this.grpFilter.Controls.Add( this.cmbFilter );
            resources.ApplyResources( this.grpFilter, "grpFilter" );
            this.grpFilter.Name = "grpFilter";
            // 
            // chkFilterEnabled
            // 
            resources.ApplyResources( this.chkFilterEnabled, "chkFilterEnabled" );
            this.chkFilterEnabled.Name = "chkFilterEnabled";
            this.chkFilterEnabled.CheckedChanged += new System.EventHandler( this.chkFilterEnabled_CheckedChanged );
            // 
            // cmbFilter
            // 
            this.cmbFilter.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList;
            resources.ApplyResources( this.cmbFilter, "cmbFilter" );
            valueListItem6.DataValue = "ValueListItem0";
            resources.ApplyResources( valueListItem6, "valueListItem1" );
            valueListItem7.DataValue = "ValueListItem4";
            resources.ApplyResources( valueListItem7, "valueListItem2" );
            valueListItem8.DataValue = "ValueListItem5";
            resources.ApplyResources( valueListItem8, "valueListItem3" );
            this.cmbFilter.Items.AddRange( new Infragistics.Win.ValueListItem[] {
            valueListItem6,
            valueListItem7,
            valueListItem8} );
            this.cmbFilter.Name = "cmbFilter";
            this.cmbFilter.ValueChanged += new System.EventHandler( this.cmbFilters_ValueChanged );
            // 
            // grpCustomFilter
            // 
            this.grpCustomFilter.Controls.Add( this.btnRemoveExtension );
            this.grpCustomFilter.Controls.Add( this.btnAddFilterExtension );
            this.grpCustomFilter.Controls.Add( this.clstCustomFilter );
            resources.ApplyResources( this.grpCustomFilter, "grpCustomFilter" );
            this.grpCustomFilter.Name = "grpCustomFilter";
            // 
            // btnRemoveExtension
            // 
            this.btnRemoveExtension.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless;
            resources.ApplyResources( this.btnRemoveExtension, "btnRemoveExtension" );
            this.btnRemoveExtension.Name = "btnRemoveExtension";
            this.btnRemoveExtension.Click += new System.EventHandler( this.btnRemoveExtension_Click );
            // 
            // btnAddFilterExtension
            // 
            this.btnAddFilterExtension.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless;
            resources.ApplyResources( this.btnAddFilterExtension, "btnAddFilterExtension" );
            this.btnAddFilterExtension.Name = "btnAddFilterExtension";
            this.btnAddFilterExtension.Click += new System.EventHandler( this.btnAddFilterExtension_Click );
            // 
            // clstCustomFilter
            // 
            this.clstCustomFilter.ContextMenu = this.cmnuCustomFilter;
            resources.ApplyResources( this.clstCustomFilter, "clstCustomFilter" );
            this.clstCustomFilter.Name = "clstCustomFilter";
            this.clstCustomFilter.Sorted = true;
            // 
            // cmnuCustomFilter
            // 
            this.cmnuCustomFilter.MenuItems.AddRange( new System.Windows.Forms.MenuItem[] {
            this.cmnuCustomRuleNew,
            this.cmnuCustomFilterEdit,
            this.menuItem4,
            this.cmnuCustomFilterRemove} );
            // 
            // cmnuCustomRuleNew
            // 
            this.cmnuCustomRuleNew.Index = 0;
            resources.ApplyResources( this.cmnuCustomRuleNew, "cmnuCustomRuleNew" );
            this.cmnuCustomRuleNew.Click += new System.EventHandler( this.cmnuCustomRuleNew_Click );
            // 
            // cmnuCustomFilterEdit
            // 
            this.cmnuCustomFilterEdit.Index = 1;
            resources.ApplyResources( this.cmnuCustomFilterEdit, "cmnuCustomFilterEdit" );
            this.cmnuCustomFilterEdit.Click += new System.EventHandler( this.cmnuCustomFilterEdit_Click );
            // 
            // menuItem4
            // 
            this.menuItem4.Index = 2;
            resources.ApplyResources( this.menuItem4, "menuItem4" );
            // 
            // cmnuCustomFilterRemove
            // 
            this.cmnuCustomFilterRemove.Index = 3;
            this.cmnuCustomFilterRemove.MenuItems.AddRange( new System.Windows.Forms.MenuItem[] {
            this.cmnuCustomFilterRemoveLine,
            this.cmnuCustomFilterRemoveCheckedLines,
            this.cmnuCustomFilterRemoveUncheckedLines} );
            resources.ApplyResources( this.cmnuCustomFilterRemove, "cmnuCustomFilterRemove" );
            // 
            // cmnuCustomFilterRemoveLine
            // 
            this.cmnuCustomFilterRemoveLine.Index = 0;
            resources.ApplyResources( this.cmnuCustomFilterRemoveLine, "cmnuCustomFilterRemoveLine" );
            this.cmnuCustomFilterRemoveLine.Click += new System.EventHandler( this.cmnuCustomFilterRemoveLine_Click );
            // 
            // cmnuCustomFilterRemoveCheckedLines
            // 
            this.cmnuCustomFilterRemoveCheckedLines.Index = 1;
            resources.ApplyResources( this.cmnuCustomFilterRemoveCheckedLines, "cmnuCustomFilterRemoveCheckedLines" );
            this.cmnuCustomFilterRemoveCheckedLines.Click += new System.EventHandler( this.cmnuCustomFilterRemoveCheckedLines_Click );
            // 
            // cmnuCustomFilterRemoveUncheckedLines
            // 
            this.cmnuCustomFilterRemoveUncheckedLines.Index = 2;
            resources.ApplyResources( this.cmnuCustomFilterRemoveUncheckedLines, "cmnuCustomFilterRemoveUncheckedLines" );
            this.cmnuCustomFilterRemoveUncheckedLines.Click += new System.EventHandler( this.cmnuCustomFilterRemoveUncheckedLines_Click );
            // 
            // grpSearchLocations
            // 
            this.grpSearchLocations.Controls.Add( this.chkRemovableDrives );
            this.grpSearchLocations.Controls.Add( this.chkRemoteDrives );
            this.grpSearchLocations.Controls.Add( this.chkLocalDrives );
            resources.ApplyResources( this.grpSearchLocations, "grpSearchLocations" );
            this.grpSearchLocations.Name = "grpSearchLocations";
            // 
            // chkRemovableDrives
            // 
            resources.ApplyResources( this.chkRemovableDrives, "chkRemovableDrives" );
            this.chkRemovableDrives.Name = "chkRemovableDrives";
            // 
            // chkRemoteDrives
            // 
            resources.ApplyResources( this.chkRemoteDrives, "chkRemoteDrives" );
            this.chkRemoteDrives.Name = "chkRemoteDrives";
            // 
            // chkLocalDrives
            // 
            this.chkLocalDrives.Checked = true;
            this.chkLocalDrives.CheckState = System.Windows.Forms.CheckState.Checked;
            resources.ApplyResources( this.chkLocalDrives, "chkLocalDrives" );
            this.chkLocalDrives.Name = "chkLocalDrives";
            // 
            // FilterDialog
            // 
            resources.ApplyResources( this, "$this" );
            this.Controls.Add( this.grpSearchLocations );
            this.Controls.Add( this.grpCustomFilter );
            this.Controls.Add( this.grpFilter );
            this.Name = "FilterDialog";
            this.InitDialog += new Torvolio.CyGUI.Base.CyInitDialogEventHandler( grpWildcards_InitDialog );
            this.FinishedDialog += new Torvolio.CyGUI.Base.CyFinishDialogEventHandler( grpWildcards_FinishedDialog );
            this.Controls.SetChildIndex( this.grpFilter, 0 );
            this.Controls.SetChildIndex( this.grpCustomFilter, 0 );
            this.Controls.SetChildIndex( this.grpSearchLocations, 0 );
            ((System.ComponentModel.ISupportInitialize)(this.grpFilter)).EndInit();
            this.grpFilter.ResumeLayout( false );
            this.grpFilter.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cmbFilter)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpCustomFilter)).EndInit();
            this.grpCustomFilter.ResumeLayout( false );
            ((System.ComponentModel.ISupportInitialize)(this.grpSearchLocations)).EndInit();
            this.grpSearchLocations.ResumeLayout( false );
            this.ResumeLayout( false );

        }
    }
}
