/*
 * Fills a tree from the database root with every category and material, each node tagged with its
 * object, and renames materials through label edits. A rename sets the name on the database's own
 * material at once; closing with OK then writes the database.
 */
using System;
using System.Windows.Forms;

namespace Torvolio.CaltaRa.Materials
{
    /// <summary>
    /// Edits the material database: its categories and materials as a tree whose material names can be changed;
    /// OK writes the database.
    /// </summary>
    public class EditMaterialDatabaseDialog : Form
    {
        private readonly TreeView tree = new TreeView();
        private readonly Button okButton = new Button();
        private readonly Button cancelButton = new Button();

        public EditMaterialDatabaseDialog()
        {
            Text = ResourceHelper.GetString("strMaterialDatabase");
            Width = 400;
            Height = 500;
            tree.Dock = DockStyle.Fill;
            tree.LabelEdit = true;
            // Only nodes tagged with a material can be edited; category names stay fixed.
            tree.BeforeLabelEdit += (sender, e) => e.CancelEdit = !(e.Node.Tag is AECMaterial);
            tree.AfterLabelEdit += (sender, e) =>
            {
                // A null label comes from an edit that was cancelled or left unchanged; it and an
                // empty label keep the old name.
                if (!string.IsNullOrEmpty(e.Label))
                    ((AECMaterial)e.Node.Tag).Name = e.Label;
            };
            okButton.Text = "OK";
            okButton.DialogResult = DialogResult.OK;
            okButton.Dock = DockStyle.Bottom;
            cancelButton.Text = ResourceHelper.GetString("strCancel");
            cancelButton.DialogResult = DialogResult.Cancel;
            cancelButton.Dock = DockStyle.Bottom;
            Controls.Add(tree);
            Controls.Add(okButton);
            Controls.Add(cancelButton);
            AcceptButton = okButton;
            CancelButton = cancelButton;
            AddCategory(tree.Nodes, AECManager.MaterialDatabase.Root);
        }

        /// <summary>
        /// Depth first: each category's subcategories, with their contents, come before its own
        /// materials.
        /// </summary>
        private static void AddCategory(TreeNodeCollection nodes, AECMaterialCategory category)
        {
            foreach (AECMaterialCategory child in category.Children)
            {
                TreeNode node = nodes.Add(child.Name);
                node.Tag = child;
                AddCategory(node.Nodes, child);
            }
            foreach (AECMaterial material in category.Materials)
                nodes.Add(material.Name).Tag = material;
        }

        protected override void OnClosed(EventArgs e)
        {
            // Closing by Cancel or by the window's close box gives no OK result, so nothing is
            // written.
            if (DialogResult == DialogResult.OK)
                AECManager.MaterialDatabase.WriteDatabase();
            base.OnClosed(e);
        }
    }
}
