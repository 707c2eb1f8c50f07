/*
 * Carries the result of one AddFilesToView call: the folder path, the number of folder entries or
 * -1, and the restored selection index or -1. CurrentNode stays null until assigned.
 */
using System;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Converter
{
	public class FileView
	{
		private TreeNode node;
		private string currentPath;
		private int subIndex;
		private int selectedIndex;

		public FileView(string currentPath, int subIndex, int selectedIndex)
		{
			this.currentPath = currentPath;
			this.subIndex = subIndex;
			this.selectedIndex = selectedIndex;
		}

		public TreeNode CurrentNode
		{
			get{return node;}
			set{node = value;}
		}

		public string Path
		{
			get{return currentPath;}
		}

		public int SubDirIndex
		{
			get{return subIndex;}
		}

		public int SelectedIndex
		{
			get{return selectedIndex;}
		}
	}
}
