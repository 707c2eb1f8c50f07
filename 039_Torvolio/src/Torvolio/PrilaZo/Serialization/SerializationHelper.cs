using System;
using System.Collections.Specialized;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters;
using System.Runtime.Serialization.Formatters.Binary;

using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;


namespace Torvolio.PrilaZo.Serialization
{

	/// <summary>
	/// Covering holding some properties in the best way
	/// </summary>
	public class SerializationContextBackup
	{

		private int _fileVersionHigh;

		private int _fileVersionLow;

		private ILoader _currentLoader;

		private IWriter _currentWriter;

		private object _tag;

		#region ** Public properties

		public int FileVersionHigh
		{
			get { return _fileVersionHigh; }
			set { _fileVersionHigh = value; }
		}

		public int FileVersionLow
		{
			get { return _fileVersionLow; }
			set { _fileVersionLow = value; }
		}

		public ILoader CurrentLoader
		{
			get { return _currentLoader; }
			set { _currentLoader = value; }
		}

		public IWriter CurrentWriter
		{
			get { return _currentWriter; }
			set { _currentWriter = value; }
		}

		public object Tag
		{
			get { return _tag; }
			set { _tag = value; }
		}


		#endregion

		/// <summary>
		/// Restores the values of this instance's cover
		/// </summary>
		public void Restore()
		{

			SerializationContext cxt = Util.DefaultFormatter.Context.Context as SerializationContext;

			// in any case no need to nest in try/catch
			if (cxt == null)
				return;

			cxt.FileVersionHigh = _fileVersionHigh;
			cxt.FileVersionLow = _fileVersionLow;

			cxt.CurrentLoader = _currentLoader;
			cxt.CurrentWriter = _currentWriter;

			cxt.Tag = _tag;
		}
	}


	/// <summary>
	/// Represents default serialization binder implementation
	/// that controls the binding of a serialized object to a type
	/// </summary>
	public class DefaultSerializationBinder : SerializationBinder
	{

		/// <summary>
		/// Controls the binding of a serialized object to a type; 
		/// used in serialization and deserialization.      
		/// </summary>
		public override Type BindToType(string assemblyName, string typeName)
		{
			#region ** ( fix up old type names and assemblies in case of surface is allowed to be loaded )

			// Parts that kept the earlier name (e.g. Brivelin.PlugIns.PsiTherm) are bound by their own name below.
			string keptTypeName = typeName;
			typeName = typeName.Replace("Brivelin", "Torvolio");

			if (typeName.StartsWith("0."))
			{

				if (typeName == "0.\u0001")
					typeName = "Torvolio.PlugIns.SurfaceEditor.BaseSurface";
				else if (typeName == "0.\u0003")
					typeName = "Torvolio.PlugIns.SurfaceEditor.SurfaceProperties";

				else if (typeName == "0.a")
					typeName = "Torvolio.PlugIns.SurfaceEditor.BaseSurface";
				else if (typeName == "0.b")
					typeName = "Torvolio.PlugIns.SurfaceEditor.SurfaceProperties";

				else if (typeName == "0.I" || typeName == "0.1h" || typeName == "0.1f" || typeName == "0.E" || typeName == "0.0")
					typeName = "Torvolio.DalbeNia.ApartmentViews.ApartmentView2D";

				else if (typeName == "0.J" || typeName == "0.1i" || typeName == "0.1g" || typeName == "0.F" || typeName == "0.2")
					typeName = "Torvolio.DalbeNia.ApartmentViews.ApartmentViewManTopView";

				else if (typeName == "0.j" || typeName == "0.1H" || typeName == "0.1F" || typeName == "0.f" || typeName == "0.1")
					typeName = "Torvolio.DalbeNia.ApartmentViews.ApartmentView2DProperties";

				else if (typeName == "0.k" || typeName == "0.1I" || typeName == "0.1G" || typeName == "0.g" || typeName == "0.3")
					typeName = "Torvolio.DalbeNia.ApartmentViews.ApartmentViewMap2D";

			}
			else if (typeName.StartsWith("2."))
			{
				if (typeName == "2.I" || typeName == "2.f" || typeName == "2.H" || typeName == "2.B")
					typeName = "Torvolio.PlugIns.FRWPlan.Base.BaseFEPText";

				else if (typeName == "2.i" || typeName == "2.E" || typeName == "2.h" || typeName == "2.b")
					typeName = "Torvolio.PlugIns.FRWPlan.Base.BaseFEPSymbol";
			}

			if (!ignoreAssemblyName(typeName))
			{
				// remove version, culture and public token - that may cause problems

				int commaStart = assemblyName.IndexOf(",");

				if (commaStart >= 0)
					assemblyName = assemblyName.Substring(0, commaStart);

			}

			#endregion


			#region ** For classes that have type params (templates/generics) :

			int startIndex = typeName.IndexOf("[[");

			if (startIndex >= 0)
			{
				startIndex += 2;

				int endIndex = typeName.IndexOf("]]");

				if (endIndex >= 0 && endIndex >= startIndex)
				{
					// firstType - the full description of the type parameter
					string firstType = typeName.Substring(startIndex, endIndex - startIndex);

					int commaStart = firstType.IndexOf(",");
					if (commaStart >= 0 && !ignoreAssemblyName(firstType))
					{
						// the type name of the type parameter
						string t = firstType.Substring(0, commaStart);
						// the full assembly name of the type parameter
						commaStart += 2;
						string a = firstType.Substring(commaStart, firstType.Length - commaStart);

						int assemblyStart = a.IndexOf(",");

						if (assemblyStart >= 0)
						{
							// the short assembly name
							a = a.Substring(0, assemblyStart);

							#region ** hard FIXUP

							// AcadImportMText
							if (t.StartsWith("Torvolio.PlugIns.DxfImport.Entities.AcadImportMText+"))
								t = "Torvolio.PlugIns.DxfImport.Entities.AcadTextSwitch";

							#endregion

							typeName = typeName.Replace(firstType, string.Format("{0}, {1}", t, a));
						}
					}

				}
			}

			#endregion

			#region ** strong assemble all "system" assemblies

			// apply the strong assembly suffixes for local system assemblies too
			if (assemblyName.StartsWith("System") && assemblyName.IndexOf(",") < 0)
			{

				// apply the strong assembly suffixes
				if (String.Compare(assemblyName, "System.Drawing") == 0)
				{
					assemblyName += ", Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a";
				}
				else if (String.Compare(assemblyName, "System.Windows.Forms") == 0)
				{
					assemblyName += ", Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b77a5c561934e089";
				}
				else
				{
					if (assemblyName.IndexOf(",") < 0)
						throw new BaseNotImplementedException(string.Format("Not able to qualify assembly '{0}'!", assemblyName));
				}
			}
			else if (assemblyName.StartsWith("Microsoft") && assemblyName.IndexOf(",") < 0)
			{

				// apply the strong assembly suffixes
				if (String.Compare(assemblyName, "Microsoft.DirectX.DirectInput") == 0)
				{
					assemblyName += ", Version=1.0.2902.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35";
				}
				else
				{
					if (assemblyName.IndexOf(",") < 0)
						throw new BaseNotImplementedException(string.Format("Not able to qualify assembly '{0}'!", assemblyName));
				}
			}

			#endregion

			Type rightTypeDefinition = System.Type.GetType(string.Format("{0}, {1}", typeName, assemblyName));

			if (rightTypeDefinition == null && keptTypeName != typeName)
				rightTypeDefinition = System.Type.GetType(string.Format("{0}, {1}", keptTypeName, assemblyName));

			if (rightTypeDefinition == null)
			{
				if (typeName.EndsWith("RoomIIBVProperties"))
				{
					typeName = typeName.Replace("RoomIIBVProperties", "RoomAreaProperties");

					rightTypeDefinition = System.Type.GetType(string.Format("{0}, {1}", typeName, assemblyName));
				}

				if (typeName.EndsWith("AreaType"))
				{
					typeName = typeName.Replace("AreaType", "RoomAreaProperties+BoundaryType");

					rightTypeDefinition = System.Type.GetType(string.Format("{0}, {1}", typeName, assemblyName));
				}
			}

			
			if (rightTypeDefinition == null)
			{
				if(GlobalConfig.LoggingLevel == LoggingLevelType.Verbose)
					 Logging.Log(this, "BindToType", string.Format("Unable to find the type '{0}' in assembly '{1}'!", typeName, assemblyName),LoggingType.Fatal);

				rightTypeDefinition = typeof(object);
			}

			return rightTypeDefinition;

		}

		/// <summary>
		/// As usual these are the system specific assemblies
		/// </summary>
		private static bool ignoreAssemblyName(string s)
		{
			return s.StartsWith("System") || s.StartsWith("Microsoft") || s.StartsWith("mscorlib");
		}

	}

	/// <summary>
	/// Represents the serialization and deserialization context 
	/// </summary>
	public class SerializationContext
	{
		private int _fileVersionHigh;

		private int _fileVersionLow;

		private ILoader _currentLoader;

		private IWriter _currentWriter;

		private ExceptionStack _currentBugStack;

		private readonly System.Collections.Generic.List<Torvolio.PrilaZo.Drawing.ICachedImage> _cachedImages = new System.Collections.Generic.List<Torvolio.PrilaZo.Drawing.ICachedImage>();

		private object _tag;


		#region ** Public properties

		public int FileVersionHigh
		{
			get { return _fileVersionHigh; }
			set { _fileVersionHigh = value; }
		}

		public int FileVersionLow
		{
			get { return _fileVersionLow; }
			set { _fileVersionLow = value; }
		}

		public ILoader CurrentLoader
		{
			get { return _currentLoader; }
			set { _currentLoader = value; }
		}

		public IWriter CurrentWriter
		{
			get { return _currentWriter; }
			set { _currentWriter = value; }
		}

		public ExceptionStack CurrentBugStack
		{
			get { return _currentBugStack; }
			set { _currentBugStack = value; }
		}

		public object Tag
		{
			get { return _tag; }
			set { _tag = value; }
		}

		public System.Collections.Generic.List<Torvolio.PrilaZo.Drawing.ICachedImage> CachedImages
		{
			get { return _cachedImages; }
		}

		#endregion

		#region ** methods

		/// <summary>
		/// Returns the serialization context's values cover
		/// </summary>
		public SerializationContextBackup Backup()
		{
			return new SerializationContextBackup()
			{
				FileVersionHigh = _fileVersionHigh,
				FileVersionLow = _fileVersionLow,
				CurrentLoader = _currentLoader,
				CurrentWriter = _currentWriter,
				Tag = _tag
			};
		}

		/// <summary>
		/// Returns the values cover of the default formatter's serialization context
		/// or null if there is no such context
		/// </summary>
		public static SerializationContextBackup BackupContext()
		{
			SerializationContext cxt = Util.DefaultFormatter.Context.Context as SerializationContext;

			if (cxt != null)
				return cxt.Backup();

			return null;
		}

		#endregion
	}


	/// <summary>
	/// Provides serialization utilities
	/// </summary>
	public static class Util
	{
		#region ** data

		private static IFormatter _formatter;

		private static StringCollection _classVersionNamespaces;

		private static readonly BaseSortedDictionary<string, int> _applicationVersions = new BaseSortedDictionary<string, int>();

		/// <summary>
		/// Type name against class versions (container for the current class version)
		/// </summary>
		private static BaseSortedDictionary<string, int> _currentVersions;

		// helper for guid fixup
		private static BaseSortedDictionary<Guid, Guid> _currentGuidFixUps;		

		#endregion

		#region ** properties

		#region ** formatter

		/// <summary>
		/// Provides singleton instance of the <see cref="BinaryFormatter"/>
		/// using the as the binder <see cref="DefaultSerializationBinder"/>.
		/// set default serialization context - with no values
		/// </summary>
		public static IFormatter DefaultFormatter
		{
			get
			{
				if (_formatter == null)
				{
					_formatter = new BinaryFormatter(null, new StreamingContext(StreamingContextStates.All, new SerializationContext()));

					// With the Simple format the assembly names are written in the short form.
					((BinaryFormatter)_formatter).AssemblyFormat = FormatterAssemblyStyle.Simple;

					// must come after setting the context (setting context clear the binder, too)
					_formatter.Binder = new DefaultSerializationBinder();
				}
				return _formatter;
			}
		}

		#endregion

		#region ** class version

		/// <summary>
		/// The namespaces whitch are used to apply the class versioning
		/// </summary>
		public static StringCollection ClassVersionNamespaces
		{
			get
			{
				if (_classVersionNamespaces == null)
				{
					_classVersionNamespaces = new StringCollection();

					_classVersionNamespaces.Add("Torvolio");//!!!!!!

					_classVersionNamespaces.Add("FenviVan");
				}

				return _classVersionNamespaces;
			}
		}

		#region ** AppVersions

		/// <summary>
		/// Type name against class version (container for the all registered application's class versions)
		/// </summary>
		public static BaseSortedDictionary<string, int> ApplicationClassVersions
		{
			get { return _applicationVersions; }
		}

		#endregion



		#region ** 

		/// <summary>
		/// Type name against class version (container for the current class version)
		/// </summary>
		public static BaseSortedDictionary<string, int> CurrentClassVersions
		{
			get { return _currentVersions; }
			set { _currentVersions = value; }
		}

		#endregion


		#endregion


		#region ** Guid fix up

		/// <summary>
		/// for old guids helping table
		/// </summary>
		public static BaseSortedDictionary<Guid, Guid> CurrentGuidFixUps
		{
			get { return _currentGuidFixUps; }
			set { _currentGuidFixUps = value; }
		}

		#endregion

		#endregion

		#region ** methods

		/// <summary>
		/// Формирует полное описание типа <see cref="Type"/>; для типов, которые 
		/// не базируются на сборках .NET Framework ("System".*), 
		/// используется короткое имя сборки.
		/// </summary>
		public static string GetSmartTypeDescription(Type type)
		{
			if (type == null)
				return string.Empty;

			string assemblyFullName = type.Assembly.FullName;

			int ckPos = assemblyFullName.IndexOf(",");

			if (ckPos >= 0 && !assemblyFullName.StartsWith("System"))
				assemblyFullName = assemblyFullName.Substring(0, ckPos);

			return string.Format("{0}, {1}", type.FullName, assemblyFullName);
		}


		public static TValue Deserialize<TValue>(SerializationInfo info, string valueName, TValue defaultValue)
		{

			try
			{
				SerializationInfoEnumerator enumerator = info.GetEnumerator();

				while (enumerator.MoveNext())
				{
					if (enumerator.Name == valueName)
					{
						return (TValue)info.GetValue(valueName, defaultValue != null ? defaultValue.GetType() : typeof(TValue));
					}
				}
			}
			catch
			{

			}

			return defaultValue;
		}

		#region ** class version

		/// <summary>
		/// Initializes the class version with values read from the application assemblies
		/// </summary>
		public static void InitializeApplicationClassVersions()
		{
			_applicationVersions.Clear();

			foreach (System.Reflection.Assembly assm in System.AppDomain.CurrentDomain.GetAssemblies())
			{
				// skip the assemblies from the global assembly cache
				if (assm.GlobalAssemblyCache)
					continue;

				if (assm.FullName.StartsWith("Tao"))
					continue;

				if (assm.FullName.StartsWith("OpenTK"))
					continue;

				if (assm.FullName.StartsWith("ICSharpCode"))
					continue;

				try
				{
					Type[] allTypesInAssembly = assm.GetTypes();

					foreach (Type type in allTypesInAssembly)
					{
						if (!type.IsClass)
							continue;

						if (string.IsNullOrEmpty(type.Namespace))
							continue;

						if (!isCandidateForClassVersion(type.Namespace))
							continue;

						foreach (Attribute attribute in type.GetCustomAttributes(typeof(ClassVersionAttribute), false))
						{
							ClassVersionAttribute cVer = attribute as ClassVersionAttribute;

							if (cVer != null && !string.IsNullOrEmpty(type.FullName))
							{
								_applicationVersions.Add(type.FullName, cVer.Version);
								break;
							}
						}
					}
				}
				catch
				{
				}
			}

		}

		/// <summary>
		/// Returns the application's class version with the given type name
		/// </summary>
		public static int GetApplicationClassVersion(string typeFullName)
		{
			if (!_applicationVersions.ContainsKey(typeFullName))
				return -1;

			return _applicationVersions[typeFullName];
		}

		/// <summary>
		/// Returns the current (opened/save) file class version with the given type name
		/// </summary>
		public static int GetCurrentClassVersion(string typeFullName)
		{
			if (_currentVersions == null || !_currentVersions.ContainsKey(typeFullName))
				return -1;

			return _currentVersions[typeFullName];
		}

		#endregion

		#region ** GUID FixUp

		/// <summary>
		/// Records a mapping so that when a link to oldGuid is encountered 
		/// during the load, the link gets bound to newGuid, instead of the 
		/// object that currently has oldGuid.
		/// </summary>
		public static void AddGuidFixUp(Guid oldGuid, Guid newGuid)
		{

			if (_currentGuidFixUps == null)
				_currentGuidFixUps = new BaseSortedDictionary<Guid, Guid>();

			if (_currentGuidFixUps.ContainsKey(oldGuid))
			{
				// wohl aus verschiedenen Bezügen
				_currentGuidFixUps[oldGuid] = newGuid;
				return;
			}

			_currentGuidFixUps.Add(oldGuid, newGuid);
		}

		/// <summary>
		/// Retieves a previously added upFixup GUID, or the original
		/// GUID if no fixup is stored.
		/// </summary>
		public static Guid GetFixedUpGuid(Guid existingGuid)
		{
			if (_currentGuidFixUps == null || !_currentGuidFixUps.ContainsKey(existingGuid))
				return existingGuid;

			return _currentGuidFixUps[existingGuid];
		}

		#endregion

		#region ** exception handling

		/// <summary>
		/// Adds an exception to the <see cref="SerializationContext.CurrentBugStack"/>.
		/// </summary>
		/// <param name="exception">The exception to remember</param>
		public static void RememberException(Exception exception)
		{
			if (exception == null)
				return;

			SerializationContext cxt = DefaultFormatter.Context.Context as SerializationContext;
			if (cxt == null)
				return;
			if (cxt.CurrentBugStack == null)
				return;


			cxt.CurrentBugStack.Exceptions.Push(exception);
		}

		public static bool HasErros()
		{
			SerializationContext cxt = DefaultFormatter.Context.Context as SerializationContext;

			if (cxt == null)
				return false;
			if (cxt.CurrentBugStack == null)
				return false;

			return cxt.CurrentBugStack.HasErrors;
		}

		public static void ResetErrorState()
		{
			SerializationContext cxt = DefaultFormatter.Context.Context as SerializationContext;

			if (cxt == null)
				return;
			if (cxt.CurrentBugStack == null)
				return;

			cxt.CurrentBugStack.Reset();
			cxt.CurrentBugStack = null;
		}

		#endregion

		public static string UpdateNamespace(string typeName)
		{
			if (typeName.StartsWith("Brivelin"))
			{
				typeName = typeName.Replace("Brivelin", "Torvolio");
			}

			return typeName;
		}

		#endregion

		#region ** private helpers

		private static bool isCandidateForClassVersion(string p)
		{
			foreach (string ns in ClassVersionNamespaces)
			{
				if (p.StartsWith(ns, StringComparison.Ordinal))
					return true;
			}

			return false;
		}

		#endregion
	}
}
