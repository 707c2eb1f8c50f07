/*
 * Models a folder location that is either a physical path or a virtual shell special-folder kind,
 * with a flag choosing which one is in effect. Constructors pick the kind, the Path setter
 * switches to a physical path and the SpecialFolderType setter switches to a virtual folder.
 * MoveInside and MoveUpwards navigate: into a Shell32 folder item, or up through parent
 * directories to the drive root, then MyComputer, then Desktop. Two static tables are built once
 * from the shell's folder titles and map each kind to its display name and back. Non-file-system
 * items are resolved by looking up their name in these tables.
 */
using Shell32;
using System;
using System.IO;
using System.Collections;
using System.Windows.Forms;
using static Torvolio.PrilaZo.Win32.Kernel32Api;
using static Torvolio.PrilaZo.Win32.Shell32Api;

namespace Torvolio.PrilaZo.IO
{
	/// <summary>
	/// The purpose of this class is to simulate the special properties of a folder that has a special meaning (such as the MyComputer folder)
	/// </summary>
	public class FileSystemFolder
	{
		/// <summary>
		/// Decides which of the next two fields counts: when true only shellSpecialFolderType
		/// matters and physicalPath is kept empty. When false only physicalPath matters, and a
		/// leftover shellSpecialFolderType is ignored by Equals and GetHashCode.
		/// </summary>
		private bool		isVirtual		=	false;
		private string		physicalPath	=	String.Empty;
		/// <summary>
		/// Never set by the first two constructors, so it keeps the enum's zero value until a
		/// virtual kind is assigned.
		/// </summary>
		private	ShellSpecialFolderType shellSpecialFolderType;
		
		public FileSystemFolder()
		{
			isVirtual		=	false;
			physicalPath	=	String.Empty;
		}
		
		public FileSystemFolder(string path)
		{
			isVirtual		=	false;
			physicalPath	=	path;
		}
		
		public FileSystemFolder(ShellSpecialFolderType specialFolderType)
		{
			isVirtual			=	true;
			physicalPath		=	String.Empty;
			shellSpecialFolderType		=	specialFolderType;
		}
		
		/// <summary>
		/// A file-system item keeps its path and anything else becomes virtual, found by display
		/// name in specialFolderTypes.
		/// </summary>
		public FileSystemFolder(Shell32.FolderItem folderItem)
		{
			if (folderItem == null)
			{
				throw new BaseArgumentNullException("folderItem");
			}
			if (folderItem.IsFileSystem)
			{
				isVirtual		=	false;
				physicalPath	=	folderItem.Path;
			}
			else
			{
				isVirtual			=	true;
				physicalPath		=	String.Empty;
				// Unboxing the lookup result throws when the item's name is not in the table or
				// the table is null, unlike MoveInside, which leaves the folder unchanged in that
				// case.
				shellSpecialFolderType		=	(ShellSpecialFolderType)specialFolderTypes[folderItem.Name];
			}
		}
		
		public bool IsVirtual
		{
			get
			{
				return this.isVirtual;
			}
		}

		/// <summary>
		/// A virtual folder's path is worked out on each read from Environment.GetFolderPath. For
		/// example, MyDocuments gives the user's Personal folder while physicalPath stays empty.
		/// MyNetworkPlaces, Fonts and kinds not listed give an empty string.
		/// </summary>
		public string Path
		{
			get
			{
				if (isVirtual)
				{
					switch(this.shellSpecialFolderType)
					{
						case ShellSpecialFolderType.Desktop							:
							return System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);
						case ShellSpecialFolderType.MyComputer						:
							return System.Environment.GetFolderPath(Environment.SpecialFolder.MyComputer);
						case ShellSpecialFolderType.MyDocuments						:
							return System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
						case ShellSpecialFolderType.MyNetworkPlaces					:
							return String.Empty;
						case ShellSpecialFolderType.MyPictures						:
							return System.Environment.GetFolderPath(Environment.SpecialFolder.MyPictures);
						case ShellSpecialFolderType.Favorites						:
							return System.Environment.GetFolderPath(Environment.SpecialFolder.Favorites);
						case ShellSpecialFolderType.Fonts							:
							return String.Empty;
						case ShellSpecialFolderType.History							:
							return System.Environment.GetFolderPath(Environment.SpecialFolder.History);
						case ShellSpecialFolderType.Recent							:
							return System.Environment.GetFolderPath(Environment.SpecialFolder.Recent);
						case ShellSpecialFolderType.Templates						:
							return System.Environment.GetFolderPath(Environment.SpecialFolder.Templates);
						case ShellSpecialFolderType.UserProfile						:
							return System.Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
					}
					return String.Empty;
				}
				return physicalPath;
			}
			set
			{
				// Case-insensitive match with the stored path makes the assignment a no-op.
				// Because a virtual folder holds an empty path, assigning an empty string to it
				// leaves it virtual.
				if (String.Compare(physicalPath, value, true)==0)
				{
					return;
				}
				isVirtual		=	false;
				physicalPath	=	value;
			}
		}
		
		public ShellSpecialFolderType SpecialFolderType
		{
			get
			{
				return shellSpecialFolderType;
			}
			set
			{
				// Reassigning the same kind to an already virtual folder changes nothing. Any
				// other assignment makes the folder virtual and drops the physical path.
				if (isVirtual && shellSpecialFolderType==value)
				{
					return;
				}
				shellSpecialFolderType	=	value;
				isVirtual			=	true;
				physicalPath		=	String.Empty;
			}
		}
		/// <summary>
		/// Copies all three fields directly, including a leftover special-folder kind, so the
		/// destination equals this instance. Self-copies and null are ignored.
		/// </summary>
		public void CopyValuesTo(FileSystemFolder destination)
		{
			if ((object)destination==(object)this || (object)destination==null)
			{
				return;
			}
			destination.isVirtual		=	isVirtual;
			destination.physicalPath	=	physicalPath;
			destination.shellSpecialFolderType	=	this.shellSpecialFolderType;
		}
		public void CopyValuesFrom(FileSystemFolder source)
		{
			if ((object)source==(object)this || (object)source==null)
			{
				return;
			}
			shellSpecialFolderType	=	source.shellSpecialFolderType;
			this.isVirtual		=	source.isVirtual;
			this.physicalPath	=	source.physicalPath;
		}

		/// <summary>
		/// Does nothing for null or non-folder items, and also for virtual items whose display name
		/// has no entry in specialFolderTypes.
		/// </summary>
		public void MoveInside(Shell32.FolderItem folderItem)
		{
			if (folderItem==null || !folderItem.IsFolder)
			{
				return;
			}
			if (folderItem.IsFileSystem)
			{
				isVirtual		=	false;
				physicalPath	=	folderItem.Path;
			}
			else
			{
				object specialFolderType	=	specialFolderTypes[folderItem.Name];
				if (specialFolderType == null)
				{
					return;
				}
				isVirtual			=	true;
				physicalPath		=	String.Empty;
				// Goes through the property setter, which sets the same flag and path again and
				// stores the kind.
				SpecialFolderType	=	(ShellSpecialFolderType)specialFolderType;
			}
		}

		/// <summary>
		/// A virtual folder other than Desktop jumps straight to Desktop, and Desktop has no
		/// parent, so it stays. A physical folder moves to its parent directory, or to MyComputer
		/// when it already is the drive root.
		/// </summary>
		public void MoveUpwards()
		{
			if (IsVirtual)
			{
				switch(SpecialFolderType)
				{
					case ShellSpecialFolderType.Desktop					:	
						return;
					default												:
						SpecialFolderType	=	ShellSpecialFolderType.Desktop;
						return;
				}
			}
			else
			{
				try
				{
					// Example: for "C:\" the root is also "C:\", so the folder becomes MyComputer.
					// For "C:\a\b" it is "C:\", so the parent branch runs.
					if (String.Compare(Path, System.IO.Path.GetPathRoot(Path), true)==0)
					{
						SpecialFolderType	=	ShellSpecialFolderType.MyComputer;
					}
					else
					{
						// Appends ".." with a separator only when needed and lets GetFullPath
						// resolve it. For example, "C:\a\b" becomes "C:\a\b\.." and then "C:\a",
						// and "C:\a\" becomes "C:\a\.." and then "C:\".
						Path	=	System.IO.Path.GetFullPath((Path.EndsWith(@"\"))? (Path+@"..") : (Path+@"\.."));
					}
				}
				catch (Exception exc)
				{
					// A path that GetPathRoot or GetFullPath rejects is logged, and the folder
					// keeps its previous value.
					Torvolio.PrilaZo.Logging.Log(this, new Torvolio.PrilaZo.BaseInvalidOperationException(Path, exc));
				}
			}
		}
		
		/// <summary>
		/// Gets the names of the special folders according to the current culture settings, indexed by their ShellSpecialFolderType
		/// </summary>
		public static readonly Hashtable	specialFolderNames	=	CreateSpecialFolderNames();
		
		/// <summary>
		/// The objects in the SpecialFolderTypes are represented by ShellSpecialFolderType
		/// They are indexed by the names of the special folders according to the current culture settings,
		/// so you should use this structure to find the actual special folder type from its name. This value is later used to create a FileSystemFolder instance, which uses ShellSpecialFolderType internally
		/// to take different kinds of action according to its value.
		/// </summary>
		public static readonly Hashtable	specialFolderTypes	=	CreateSpecialFolderTypes();
		/// <summary>
		/// Runs during static initialization and asks the shell for the title of each of the eleven
		/// kinds, which matches the initial capacity. A kind whose folder is unavailable or has an
		/// empty title is left out. Any exception is logged and leaves specialFolderNames null.
		/// </summary>
		private static Hashtable CreateSpecialFolderNames()
		{
			try
			{
				Hashtable specialFolderNames	=	new Hashtable(11)				;
				Shell32.ShellClass	shell		=	new Shell32.ShellClass()		;
				Shell32.Folder folder			=	shell.NameSpace(ShellSpecialFolderType.Desktop);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.Desktop, folder.Title)			;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.MyComputer);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.MyComputer, folder.Title)			;
				}
				
				folder							=	shell.NameSpace(ShellSpecialFolderType.MyDocuments);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.MyDocuments, folder.Title)		;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.MyNetworkPlaces);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.MyNetworkPlaces, folder.Title);
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.MyPictures);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.MyPictures, folder.Title)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.Favorites);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.Favorites, folder.Title)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.Fonts);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.Fonts, folder.Title)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.History);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.History, folder.Title)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.Recent);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.Recent, folder.Title)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.Templates);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.Templates, folder.Title)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.UserProfile);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderNames.Add(ShellSpecialFolderType.UserProfile, folder.Title)				;
				}
				return specialFolderNames;
			}
			catch(Exception exc)
			{
				Logging.Log(null, "CreateSpecialFolderNames()", exc, LoggingType.ExceptionCaught);
				return null;
			}
		}

		/// <summary>
		/// Builds the reverse of specialFolderNames, keyed by title with the default case-sensitive
		/// string comparison, so a folder item's name must match a title exactly. Hashtable.Add
		/// throws if two kinds share a title, and the catch block then leaves the whole table null,
		/// not just the duplicate missing.
		/// </summary>
		private static Hashtable CreateSpecialFolderTypes()
		{
			try
			{
				Hashtable specialFolderTypes	=	new Hashtable(11)				;
				Shell32.ShellClass	shell		=	new Shell32.ShellClass()		;
				Shell32.Folder folder			=	shell.NameSpace(ShellSpecialFolderType.Desktop);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.Desktop)			;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.MyComputer);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.MyComputer)			;
				}
				
				folder							=	shell.NameSpace(ShellSpecialFolderType.MyDocuments);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.MyDocuments)		;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.MyNetworkPlaces);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.MyNetworkPlaces);
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.MyPictures);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.MyPictures)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.Favorites);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.Favorites)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.Fonts);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.Fonts)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.History);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.History)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.Recent);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.Recent)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.Templates);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.Templates)				;
				}

				folder							=	shell.NameSpace(ShellSpecialFolderType.UserProfile);
				if (folder!=null && folder.Title!=null && folder.Title.Length>0)
				{
					specialFolderTypes.Add(folder.Title, ShellSpecialFolderType.UserProfile)				;
				}
				return specialFolderTypes;
			}
			catch(Exception exc)
			{
				Logging.Log(null, "CreateSpecialFolderTypes()", exc, LoggingType.ExceptionCaught);
				return null;
			}
		}
		/// <summary>
		/// Handles null on either side itself, so Equals is only reached with two distinct non-null
		/// instances.
		/// </summary>
		public static bool operator ==(FileSystemFolder folder1, FileSystemFolder folder2)
		{
			// If both are null, or both are same instance, return true.
			if (System.Object.ReferenceEquals(folder1, folder2))
			{
				return true;
			}

			// If one is null, but not both, return false.
			if (((object)folder1 == null) || ((object)folder2 == null))
			{
				return false;
			}
			return folder1.Equals(folder2);
		}
		
		public static bool operator !=(FileSystemFolder folder1, FileSystemFolder folder2)
		{
			return !(folder1==folder2); 
		}

		/// <summary>
		/// Two virtual folders are equal when their kinds match, whatever their paths. Two physical
		/// folders are equal when their paths match ignoring case, so "C:\Temp" equals "c:\temp". A
		/// virtual and a physical folder are never equal, even when the virtual one's resolved Path
		/// is the same directory.
		/// </summary>
		public override bool Equals(object obj)
		{
			if (obj == null)
			{
				return false;
			}
			FileSystemFolder fsFolder	=	obj as FileSystemFolder;
			if(fsFolder != null)
			{
				if (this.isVirtual)
				{
					if (this.isVirtual!=fsFolder.isVirtual || this.shellSpecialFolderType!=fsFolder.shellSpecialFolderType)	
					{
						return false;
					}
					return true;
				}
				return (!fsFolder.isVirtual && String.Compare(this.physicalPath, fsFolder.physicalPath, true)==0);
			}
			return	false;
		}

		
		/// <summary>
		/// Lower-casing the path keeps the hash consistent with the case-insensitive comparison in
		/// Equals.
		/// </summary>
		public override int GetHashCode()
		{
			// Only the fields that Equals compares for each kind of folder take part in the hash.
			return  isVirtual
				?	shellSpecialFolderType.GetHashCode()
				:	physicalPath.ToLower().GetHashCode();
		}
	}
}
