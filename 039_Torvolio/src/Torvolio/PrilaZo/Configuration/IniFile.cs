using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;

using Torvolio.PrilaZo.Collections;


namespace Torvolio.PrilaZo.Configuration
{
	/// <summary>
	/// <see cref="IniFile"/> represents raw access to configuration files in INI format 
	/// and can re-store values into the files later. 
	/// Functions can manipulate only the first !!!! occurrence of the key in the given section.
	/// </summary>
	public class IniFile : ICloneable
	{

		private string _fileName;
		private readonly BaseList<IniFileSection> _sections;

		private IniFileSection _lastSection;


		#region ** constructors and destructor


		/// <summary>
		/// Ctor that always initializes all internal members to defaults.
		/// This ctor does not load data from any file
		/// </summary>
		public IniFile()
		{

			_fileName = string.Empty;
			_sections = new BaseList<IniFileSection>();
		}

		/// <summary>
		/// Copy Ctor that takes the file name and the sections of the source.
		/// This ctor does not load data from any file
		/// </summary>
		public IniFile(IniFile source)
		{

			_fileName = source._fileName;
			_sections = new BaseList<IniFileSection>();
			foreach (IniFileSection sourceSect in source._sections)
				_sections.Add((IniFileSection)sourceSect.Clone());
		}

		#endregion

		#region ** ICloneable

		/// <summary>Create a new <see cref="IniFile"/> that is a copy of this instance</summary>     
		public object Clone()
		{

			return new IniFile(this);
		}


		#endregion



		#region ** methods

		public string FileName
		{
			get { return _fileName; }
		}

		/// <summary>
		/// Определяет, существует ли секция с заданным имененм
		/// </summary>
		public bool SectionExists(string section)
		{
			return ((this[section] != null) ? true : false);
		}

		/// <summary>
		/// Определяет, существует ли ключ с заданным именем
		/// в секции с заданным имененм
		/// </summary>
		public bool KeyExists(string section, string key)
		{
			IniFileSection sect = this[section];
			return ((sect != null && sect.KeyExists(key)) ? true : false);
		}

		/// <summary>
		/// Copies all values from this instance (no new memory allocation)
		/// to dest instance.Values that are only present in dest
		/// and not in this instance remain (are left unchanged) (no memory deallocation)
		/// </summary>
		public void CopyValuesTo(IniFile destFile)
		{
			if (destFile == null)
				return;

			destFile._fileName = _fileName;

			if (destFile._sections.Count != _sections.Count)
			{
				destFile._sections.Clear();
				destFile._lastSection = null;

				foreach (IniFileSection sourceSect in _sections)
					destFile._sections.Add((IniFileSection)sourceSect.Clone());
			}
			else
			{
				for (int i = 0; i < _sections.Count; i++)
					_sections[i].CopyValuesTo(destFile._sections[i]);
			}
		}

		/// <summary>
		/// Copies all values from source instance (no new memory allocation)
		/// to this instance.
		/// </summary>
		public void CopyValuesFrom(IniFile sourceFile)
		{
			if (sourceFile == null)
				return;

			sourceFile.CopyValuesTo(this);
		}

		#endregion

		#region ** operations

		/// <summary>
		/// Reads file from INI-file
		/// and fills the data structures that correspond to
		/// the INI-file paragraphs (sections) structure.
		/// </summary>
		public void Read(string path)
		{
			if (!File.Exists(path))
				return;

			_sections.Clear();
			_lastSection = null;

			StreamReader reader = null;

			try
			{
				reader = new StreamReader(path, Encoding.Default);

				string line;
				IniFileSection sect = null;

				while ((line = reader.ReadLine()) != null)
				{
					if (line.StartsWith(";"))
						continue;

					int start = line.IndexOf("[");
					if (start >= 0 && line.TrimStart().StartsWith("["))
					{
						start += 1;
						int end = line.LastIndexOf("]");
						if (end >= 0 && end > start)
						{
							sect = new IniFileSection(line.Substring(start, end - start));

							_sections.Add(sect);
							continue;
						}
					}

					int eql = line.IndexOf("=");
					if (sect != null && eql > 0)
					{
						string key = line.Substring(0, eql);
						key = key.TrimStart();
						eql += 1;
						sect.SetValue(key, line.Substring(eql, line.Length - eql));
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this,"Read", ex.Message,LoggingType.ExceptionCaught);
				throw;

			}
			finally
			{

				if (reader != null)
					reader.Dispose();
			}
		}

		/// <summary>
		/// Writes file from data structures to INI-file with 
		/// the paragraphs (sections) structure.
		/// </summary>
		public void Write(string path)
		{

			StreamWriter writer = null;
			try
			{
				writer = new StreamWriter(path, false, Encoding.Default);

				bool firstTime = true;

				foreach (IniFileSection sect in _sections)
				{
					if (!firstTime)
						writer.WriteLine(string.Empty);

					writer.WriteLine("[{0}]", sect.Name);
					firstTime = false;

					foreach (KeyValuePair<string, string> kpVal in sect.Entries)
					{
						writer.WriteLine("{0}={1}", kpVal.Key, kpVal.Value);
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this,"Write", ex.Message,LoggingType.ExceptionCaught);
				throw;

			}
			finally
			{

				if (writer != null)
					writer.Dispose();
			}
		}

		#endregion

		#region ** GetValue

		/// <summary>
		/// If the key is not found then the <paramref name="defaultValue"/> is returned
		/// </summary>
		public bool GetValue(string section, string key, bool defaultValue)
		{
			IniFileSection sect = this[section];

			if (sect != null)
				return sect.GetValue(key, defaultValue);

			return defaultValue;
		}

		/// <summary>
		/// If the key is not found then the <paramref name="defaultValue"/> is returned
		/// </summary>
		public string GetValue(string section, string key, string defaultValue)
		{
			IniFileSection sect = this[section];

			if (sect != null)
				return sect.GetValue(key, defaultValue);

			return defaultValue;
		}

		/// <summary>
		/// If the key is not found then the <paramref name="defaultValue"/> is returned
		/// </summary>
		public double GetValue(string section, string key, double defaultValue)
		{
			IniFileSection sect = this[section];

			if (sect != null)
				return sect.GetValue(key, defaultValue);

			return defaultValue;
		}

		/// <summary>
		/// If the key is not found then the <paramref name="defaultValue"/> is returned
		/// </summary>
		public int GetValue(string section, string key, int defaultValue)
		{
			IniFileSection sect = this[section];

			if (sect != null)
				return sect.GetValue(key, defaultValue);

			return defaultValue;
		}

		/// <summary>
		/// If the key is not found then the <paramref name="defaultValues"/> is returned
		/// </summary>
		public double[] GetValues(string section, string key, double[] defaultValues)
		{
			IniFileSection sect = this[section];

			if (sect != null)
				return sect.GetValues(key, defaultValues);

			return defaultValues;
		}

		#endregion

		#region ** SetValue

		public void SetValue(string section, string key, bool newValue)
		{
			IniFileSection sect = this[section];

			if (sect != null)
				sect.SetValue(key, newValue);
		}

		public void SetValue(string section, string key, string newValue)
		{
			IniFileSection sect = this[section];

			if (sect != null)
				sect.SetValue(key, newValue);
		}

		public void SetValue(string section, string key, double newValue)
		{
			IniFileSection sect = this[section];

			if (sect != null)
				sect.SetValue(key, newValue);
		}

		public void SetValue(string section, string key, int newValue)
		{
			IniFileSection sect = this[section];

			if (sect != null)
				sect.SetValue(key, newValue);
		}

		public void SetValues(string section, string key, double[] newValues)
		{
			IniFileSection sect = this[section];

			if (sect != null)
				sect.SetValues(key, newValues);
		}

		#endregion

		#region ** Indexers

		/// <summary>
		/// Get the section with the <paramref name="name"/>
		/// </summary>
		private IniFileSection this[string name]
		{
			get
			{
				if (_lastSection != null && _lastSection.Name == name)
					return _lastSection;

				foreach (IniFileSection sect in _sections)

					if (sect.Name == name)
					{
						_lastSection = sect;
						return sect;
					}

				return null;
			}
		}

		public virtual string this[string section, string key]
		{
			get
			{
				try
				{
					IniFileSection sect = this[section];

					if (sect != null)
						return sect[key];

				}
				catch (Exception ex)
				{
					Logging.Log(this,"Indexer", ex.Message,LoggingType.ExceptionCaught);

				}
				return null;
			}
		}
		#endregion

	}

	/// <summary>
	/// <see cref="IniFileSection"/> represents the INI-file section data structure.
	/// A sectiom is always inside angle brackets in INI format par example [Section]
	/// </summary>
	public class IniFileSection : ICloneable
	{

		private string _name;
		private readonly BaseDictionary<string, string> _keyAndValues;


		#region ** constructors and destructor

		public IniFileSection(string name)
		{

			_name = name;

			_keyAndValues = new BaseDictionary<string, string>();
		}

		public IniFileSection(IniFileSection source)
		{

			_name = source._name;

			_keyAndValues = (BaseDictionary<string, string>)source._keyAndValues.Clone();
		}


		#endregion

		#region ** ICloneable

		public object Clone()
		{

			return new IniFileSection(this);
		}


		#endregion


		#region ** methods

		/// <summary>
		/// Секция в файле INI может иметь уникальное имя
		/// </summary>
		public string Name
		{
			get { return _name; }
		}

		/// <summary>
		/// Пары ключ-значение для данной секции
		/// </summary>
		protected internal BaseDictionary<string, string> Entries
		{
			get { return _keyAndValues; }
		}

		/// <summary>
		/// Copies all values from this instance (no new memory allocation)
		/// to <paramref name="destDesc"/> instance.
		/// </summary>
		public void CopyValuesTo(IniFileSection destDesc)
		{
			if (destDesc == null)
				return;

			destDesc._name = _name;

			destDesc._keyAndValues.Clear();

			foreach (KeyValuePair<string, string> each in _keyAndValues)
			{
				destDesc._keyAndValues.Add(each.Key, each.Value);
			}
		}

		/// <summary>
		/// Copies all values from source instance (no new memory allocation)
		/// to this instance.
		/// </summary>
		public void CopyValuesFrom(IniFileSection sourceDesc)
		{
			if (sourceDesc == null)
				return;

			sourceDesc.CopyValuesTo(this);
		}

		#endregion

		#region ** Public


		#region ** operations


		/// <summary>
		/// Определяет, существует ли ключ с данным именем
		/// </summary>
		public bool KeyExists(string key)
		{
			return _keyAndValues.ContainsKey(key);
		}

		#endregion

		#region ** conversion operations


		/// <summary>
		/// Если ключ не найден, то возвращается значение <paramref name="defaultValue" />
		/// </summary>
		public bool GetValue(string key, bool defaultValue)
		{
			string val = this[key];

			if (!string.IsNullOrEmpty(val))
			{
				try
				{
					return XmlConvert.ToBoolean(val);
				}
				catch (Exception ex)
				{
					Logging.Log(this,"GetValue", ex.Message,LoggingType.ExceptionCaught);
				}
			}

			return defaultValue;
		}

		/// <summary>
		/// Если ключ не найден, то возвращается значение <paramref name="defaultValue" />
		/// </summary>
		public string GetValue(string key, string defaultValue)
		{
			string val = this[key];

			if (!string.IsNullOrEmpty(val))
			{
				try
				{
					return val;
				}
				catch (Exception ex)
				{
					Logging.Log(this,"GetValue", ex.Message,LoggingType.ExceptionCaught);
				}
			}

			return defaultValue;
		}

		/// <summary>
		/// Если ключ не найден, то возвращается значение <paramref name="defaultValue" />
		/// </summary>
		public double GetValue(string key, double defaultValue)
		{
			string val = this[key];

			if (!string.IsNullOrEmpty(val))
			{
				try
				{
					return XmlConvert.ToDouble(val);
				}
				catch (Exception ex)
				{
					Logging.Log(this,"GetValue", ex.Message,LoggingType.ExceptionCaught);
				}
			}

			return defaultValue;
		}

		/// <summary>
		/// Если ключ не найден, то возвращается значение <paramref name="defaultValue" />
		/// </summary>
		public int GetValue(string key, int defaultValue)
		{
			string val = this[key];

			if (!string.IsNullOrEmpty(val))
			{
				try
				{
					return XmlConvert.ToInt32(val);
				}
				catch (Exception ex)
				{
					Logging.Log(this,"GetValue", ex.Message,LoggingType.ExceptionCaught);
				}
			}

			return defaultValue;
		}

		/// <summary>
		/// Если ключ не найден, то возвращается значение <paramref name="defaultValues" />
		/// </summary>
		public double[] GetValues(string key, double[] defaultValues)
		{
			double[] retVal = defaultValues;

			string allVals = this[key];

			if (!string.IsNullOrEmpty(allVals))
			{
				try
				{
					string[] vals = allVals.Split(',');

					retVal = new double[vals.Length];

					for (int i = 0; i < vals.Length; i++)
						retVal[i] = XmlConvert.ToDouble(vals[i]);

				}
				catch (Exception ex)
				{
					Logging.Log(this,"GetValues", ex.Message,LoggingType.ExceptionCaught);
					return defaultValues;
				}
			}

			return retVal;
		}

		public void SetValue(string key, bool newValue)
		{
			SetValue(key, XmlConvert.ToString(newValue));
		}

		public void SetValue(string key, string newValue)
		{
			try
			{
				if (_keyAndValues.ContainsKey(key))
				{
					_keyAndValues[key] = newValue;
					return;
				}

				_keyAndValues.Add(key, newValue);

			}
			catch (Exception ex)
			{
				Logging.Log(this,"SetValue", ex.Message,LoggingType.ExceptionCaught);
			}
		}

		public void SetValue(string key, double newValue)
		{
			SetValue(key, XmlConvert.ToString(newValue));
		}

		public void SetValue(string key, int newValue)
		{
			SetValue(key, XmlConvert.ToString(newValue));
		}

		public void SetValues(string key, double[] newValues)
		{
			try
			{
				StringBuilder sb = new StringBuilder();

				for (int i = 0; i < newValues.Length; i++)
				{
					sb.Append(XmlConvert.ToString(newValues[i]));

					if (i < (newValues.Length - 1))
						sb.Append(",");
				}

				SetValue(key, sb.ToString());
			}
			catch (Exception ex)
			{
				Logging.Log(this,"SetValues", ex.Message,LoggingType.ExceptionCaught);
			}
		}


		#endregion

		#region ** Indexers

		public virtual string this[string key]
		{
			get
			{
				try
				{
					return _keyAndValues[key];

				}
				catch (Exception ex)
				{
					Logging.Log(this,"Indexer", ex.Message,LoggingType.ExceptionCaught);
				}
				return null;
			}
		}

		#endregion

		#endregion



	}
}
