using System;
using System.Collections;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Summary description for ListLabelExportOptions.
	/// </summary>
	public class ListLabelExportOptions
	{
		/// <summary>
		/// Keys use Hashtable's default case-sensitive string equality. The enum overloads go
		/// through ExportOptionEnum.GetString and share this table.
		/// </summary>
		private Hashtable internalHashtable = new Hashtable();

		/// <summary>
		/// Clears the options.
		/// </summary>
		public void Clear()
		{
			internalHashtable.Clear();
		}

		/// <summary>
		/// Checks option existence.
		/// </summary>
		public bool Contains(string option)
		{
			return internalHashtable.Contains(option);
		}

		/// <summary>
		/// Checks option existence.
		/// </summary>
		public bool Contains(LlExportOption option)
		{
			return Contains(ExportOptionEnum.GetString(option));
		}

		/// <summary>
		/// Gets or sets an option.
		/// </summary>
		public string this [string option]
		{
			get
			{
				// A missing option yields null from the table, so this throws
				// NullReferenceException. Check Contains first.
				return internalHashtable[option].ToString();
			}
			set
			{
				// Overwrites an existing option, unlike Add.
				internalHashtable[option] = value;
			}
		}

		/// <summary>
		/// Gets or sets an option.
		/// </summary>
		public string this [LlExportOption option]
		{
			get
			{
				return this[ExportOptionEnum.GetString(option)];
			}
			set
			{
				this[ExportOptionEnum.GetString(option)] = value;
			}
		}

		/// <summary>
		/// Returns the number of object options.
		/// </summary>
		public int Count
		{
			get
			{
				return internalHashtable.Count;
			}
		}

		/// <summary>
		/// Returns all option names.
		/// </summary>
		public ICollection Keys
		{
			get
			{
				// This is a live view of the table, so it changes with later Add or Clear calls.
				return internalHashtable.Keys;
			}
		}

		/// <summary>
		/// Add an option and its value.
		/// </summary>
		/// <param name="option">Option name.</param>
		/// <param name="value">Option value.</param>
		public void Add(string option, string value)
		{
			// Throws ArgumentException when the option already exists, and ArgumentNullException
			// for a null name.
			internalHashtable.Add(option, value);
		}

		/// <summary>
		/// Add an option and its value.
		/// </summary>
		/// <param name="option">Option name.</param>
		/// <param name="value">Option value.</param>
		public void Add(LlExportOption option, string value)
		{
			Add(ExportOptionEnum.GetString(option), value);
		}
	}
}
