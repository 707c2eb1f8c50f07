/*
 * Carries the result of one AddFilesToView listing: the searched path, the child-folder count (or
 * -1 for none) and the selected row (or -1 for none). CurrentNode is settable and is not set by
 * the constructor.
 */
using System;
using System.Windows.Forms;
using System.IO;

namespace Torvolio.PlugIns.Converter
{
	public class FileView
	{
		private TreeNode currentNode;
		private string path;
		private int subidx;
		private int selectedidx;

		public FileView(string currentPath, int subIndex, int selectedIndex)
		{
			path = currentPath;
			subidx = subIndex;
			selectedidx = selectedIndex;
		}

		public TreeNode CurrentNode
		{
			get
			{
				return currentNode;
			}
			set
			{
				currentNode = value;
			}
		}

		public string Path
		{
			get
			{
				return path;
			}
		}

		public int SubDirIndex
		{
			get
			{
				return subidx;
			}
		}

		public int SelectedIndex
		{
			get
			{
				return selectedidx;
			}
		}
	}
}
