/*
 * Two interactive tools for the IFC model view, each a ToolAction that the owning MainForm starts,
 * feeds with mouse and key events, and later disposes. Init sets the model's selection and action
 * modes, and Dispose puts the model back to no action with nothing selected. The section tool
 * passes a clicked section block to the owner through a ToolRequest. The selection tool keeps its
 * own list of picked entities next to their Selected flags, and acts on that list through a
 * context menu, the Delete key and Shift multi-select. Inverted clicks and the Properties item
 * send one entity to the owner the same way.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Control;
using devDept.Geometry;
using devDept.Graphics;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Geo3D;
using MelviZa.Ifc;

namespace MelviZa.Core
{
	class SectionPickTool : ToolAction
	{
		IfcModel model;



		public  SectionPickTool(MainForm parent) :
			base(parent)
		{
			model = parent.Model;
		}


		public override void Init()
		{
			base.Init();
			
			model.SelectionFilterMode = selectionFilterType.FullAssembly;
			model.ActionMode = actionType.None;
			model.ActionMode = actionType.SelectVisibleByPickDynamic;
			model.AssemblySelectionMode = Workspace.assemblySelectionType.Entity;
			model.SelectOnlySectionElements = true;

			// When the model has no section elements, a message is shown and the tool ends itself
			// at once by clearing the owner's ongoing action.
			if (model.IfcGetSectionElements().Count < 1)
			{
				DialogResult dialogResult = MessageBox.Show(StringTable.Get(2004), StringTable.Get(2196), MessageBoxButtons.OK, MessageBoxIcon.Information);
				owner.SetOngoingAction(null);
			}
		}



		public override void Dispose()
		{
			base.Dispose();
			model.ActionMode = actionType.None;
			model.Entities.ClearSelection();
			model.Invalidate();

		}



		public override void DoubleClick(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			base.DoubleClick(sender, e);

		}



		public override void MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			base.MouseClick(sender, e);
			// Null when the cursor is not over a section; in that case only the selection clearing
			// below runs.
			IfcModel.SectionEntityHelper sectionHelper = model.IfcGetSectionUnderMouseCursor(e);
			if (sectionHelper != null)
			{
				// The request carries the section's block and this tool, with Result starting as
				// None; the selection is cleared only after ProcessRequest returns.
				MainForm.ToolRequest request = new MainForm.ToolRequest();
				request.EntityObject = sectionHelper.Block;
				request.Result = DialogResult.None;
				request.Tool = this;
				owner.ProcessRequest(request);
				DialogResult result = request.Result;

			}
			// Cleared after every click, hit or miss, so the picked section does not stay
			// highlighted.
			model.Entities.ClearSelection();
			model.Invalidate();


		}
	}

	class EntitySelectionTool : ToolAction
	{
		private    IfcModel model;
		/// <summary>
		/// Entities picked by this tool. MouseClick and ResetSelection keep it in step with each
		/// entity's Selected flag, and the menu, delete and hide actions read it.
		/// </summary>
		private    List<Entity> selection;
		private    ToolStripMenuItem deleteItem;
		private    ToolStripMenuItem propertiesItem;
		private    ToolStripMenuItem hideItem;
		private    ToolStripMenuItem showAllItem;
		private    ToolStripMenuItem closeItem;
		/// <summary>
		/// True only while Shift is held; MouseKeyDown sets it and any key release clears it.
		/// </summary>
		private    bool multiSelect;

		public  EntitySelectionTool(MainForm parent) :
			base(parent)
		{
			selection = new List<Entity>();
			model = parent.Model;                   
		}
		/// <summary>
		/// Builds a new menu each time Init runs and reassigns the item fields, so OnMenuOpening
		/// always works on the menu that is attached to the model now.
		/// </summary>
		private  ContextMenuStrip CreateContextMenu()
		{
			ContextMenuStrip menu = new ContextMenuStrip();
			propertiesItem = new ToolStripMenuItem(StringTable.Get(2251));
			propertiesItem.Click += new EventHandler(OnPropertiesClick);
			deleteItem = new ToolStripMenuItem(StringTable.Get(2292));
			deleteItem.Click += new EventHandler(OnDeleteClick);
			hideItem = new ToolStripMenuItem(StringTable.Get(2349));
			hideItem.Click += new EventHandler(OnHideClick);
			showAllItem = new ToolStripMenuItem(StringTable.Get(2414));
			showAllItem.Click += new EventHandler(OnShowAllClick);
			closeItem = new ToolStripMenuItem(StringTable.Get(2449));
			closeItem.Click += new EventHandler(OnCloseClick);
			int propertiesIndex = menu.Items.Add(propertiesItem);
			int deleteIndex = menu.Items.Add(deleteItem);
			int hideIndex = menu.Items.Add(hideItem);
			int showAllIndex = menu.Items.Add(showAllItem);
			int separatorIndex = menu.Items.Add(new ToolStripSeparator());
			int closeIndex = menu.Items.Add(closeItem);
			menu.Opening += new System.ComponentModel.CancelEventHandler(OnMenuOpening);
			return menu;
		}

		private  bool HasHiddenEntities()
		{
			foreach (Entity entity in model.Entities)
			{
				if (!entity.Visible)
				{
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// Runs before the menu shows. Show all needs at least one hidden entity, Delete and Hide
		/// need a selection, Properties needs exactly one picked entity, and Close is always on;
		/// for example, with three entities picked, Properties is greyed out.
		/// </summary>
		private  void OnMenuOpening(object sender, System.ComponentModel.CancelEventArgs e)
		{
			showAllItem.Enabled = HasHiddenEntities();
			if (selection.Count > 0)
			{
				deleteItem.Enabled = true;
				propertiesItem.Enabled = selection.Count == 1;
				hideItem.Enabled = true;
				closeItem.Enabled = true;
				return;
			}
			deleteItem.Enabled = false;
			propertiesItem.Enabled = false;
			hideItem.Enabled = false;
			closeItem.Enabled = true;
		}

		private  void OnCloseClick(object sender, EventArgs e)
		{
			owner.SetOngoingAction(null);
		}

		/// <summary>
		/// Hides every picked entity, redraws, then empties the selection; Show all can bring the
		/// entities back.
		/// </summary>
		private  void OnHideClick(object sender, EventArgs e)
		{
			if (selection.Count > 0)
			{
				foreach (Entity entity in selection)
				{
					entity.Visible = false;
				}
				model.Invalidate();
				ResetSelection();
			}
		}

		/// <summary>
		/// Only entities that have section data are marked as selected again before DeleteSelected,
		/// so the others are kept. For example, with two picked entities where one has no section
		/// data, one message appears and the other entity is deleted. The IfcUpdateTree work starts
		/// after the deletion.
		/// </summary>
		private  void DeleteSelection()
		{
			if (selection.Count > 0)
			{
				model.Entities.ClearSelection();
				bool notDeletable = false;
				foreach (Entity entity in selection)
				{
					if (model.FindSectionData(entity) == null)
					{
						notDeletable = true;
					}
					else
					{
						entity.Selected = true;
					}
				}
				if (notDeletable)
				{
					model.Invalidate();
					DialogResult dialogResult = MessageBox.Show(StringTable.Get(2482), StringTable.Get(2559), MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
				model.Entities.DeleteSelected();
				model.StartWork(new IfcUpdateTree());
				ResetSelection();
			}
		}

		private  void OnDeleteClick(object sender, EventArgs e)
		{
			DeleteSelection();
		}

		private  void OnPropertiesClick(object sender, EventArgs e)
		{
			if (selection.Count > 0)
			{
				MainForm.ToolRequest request = new MainForm.ToolRequest();
				request.EntityObject = selection[0];
				request.Result = DialogResult.None;
				request.Tool = this;
				owner.ProcessRequest(request);
			}
		}

		private  void OnShowAllClick(object sender, EventArgs e)
		{
			if (HasHiddenEntities())
			{
				foreach (Entity entity in model.Entities)
				{
					entity.Visible = true;
				}
				model.Invalidate();
			}
		}

		public override void Init()
		{
			base.Init();
			model.SelectionFilterMode = selectionFilterType.FullAssembly;
			model.ActionMode = actionType.None;
			// The menu is attached to the model control here and removed again in Dispose.
			model.ContextMenuStrip = CreateContextMenu();
		}



		public override void Dispose()
		{
			base.Dispose();
			model.ContextMenuStrip = null;
			model.ActionMode = actionType.None;
			model.Entities.ClearSelection();
			model.Invalidate();
		}



		public override void DoubleClick(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			base.DoubleClick(sender, e);
		}

		private  void ResetSelection()
		{
			model.Entities.ClearSelection();
			selection.Clear();
		}

		/// <summary>
		/// Right clicks are left to the context menu. Without Shift, a hit replaces the whole
		/// selection. With Shift, a hit on a selected entity deselects it and removes it from the
		/// list, and a hit on an unselected entity adds it. A click on empty space clears
		/// everything in both modes.
		/// </summary>
		public override void MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			base.MouseClick(sender, e);
			if (e.Button != MouseButtons.Right)
			{
				Entity entity = model.IfcGetEntityUnderMouseCursor(e);
				if (entity != null)
				{
					if (!multiSelect)
					{
						ResetSelection();
					}
					if (multiSelect)
					{
						if (entity.Selected)
						{
							entity.Selected = false;
							if (selection.Contains(entity))
							{
								selection.Remove(entity);
							}
							return;
						}
					}
					entity.Selected = true;
					selection.Add(entity);
				}
				else
				{
					ResetSelection();
				}
			}
		}

		/// <summary>
		/// Sends the entity under the cursor to the owner, whether it is selected or not, and
		/// leaves the selection unchanged.
		/// </summary>
		public override void InvertedClick(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			base.InvertedClick(sender, e);
			Entity entity = model.IfcGetEntityUnderMouseCursor(e);
			if (entity != null)
			{
				MainForm.ToolRequest request = new MainForm.ToolRequest();
				request.EntityObject = entity;
				request.Result = DialogResult.None;
				request.Tool = this;
				owner.ProcessRequest(request);
			}
		}

		public override void MouseKeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			base.MouseKeyDown(sender, e);
			if (e.KeyCode == Keys.Delete)
			{
				DeleteSelection();
				return;
			}
			if (e.KeyCode == Keys.ShiftKey)
			{
				multiSelect = true;
			}
		}

		public override void MouseKeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			base.MouseKeyUp(sender, e);
			// Releasing any key ends multi-select, not only releasing Shift.
			multiSelect = false;
		}
	}
}
