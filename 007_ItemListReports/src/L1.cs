/*
 * Builds an item list report from objects in a building model. ObjectListBuilder collects objects
 * whose exact runtime type appears in a configured type list. Depending on the search option, it
 * looks in the terrain, in story foils, or in the current selection. ItemListReportWriter loads a
 * semicolon-separated data file through CsvTableReader into a typed DataTable. It then merges mesh
 * objects that share a file name into one counted row of the inherited export table and hands the
 * table to the base writer.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using System.Data;
using System.Windows.Forms;

using System.IO;
using System.Collections;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Export;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;

using Torvolio.PrilaZo.IO;

using Torvolio.CyVisu.Files;


namespace ItemListReports
{
	internal class ObjectListBuilder
	{
		/// <summary>
		/// A new list is created at the start of every GetObjectList call, so a list returned
		/// earlier is not cleared by a later call.
		/// </summary>
		private BaseObjectCollList objectList = new BaseObjectCollList();

		private Document document;

		/// <summary>
		/// Matching compares each entry with GetType() for equality, so an object whose type only
		/// derives from a listed type is not included.
		/// </summary>
		private Torvolio.CyCore.Collections.TypeList includedTypes = new Torvolio.CyCore.Collections.TypeList();

		public ObjectListBuilder(Torvolio.CyCore.Collections.TypeList includedObjects, Torvolio.CyCore.Document doc)
		{
			this.document = doc;
			this.includedTypes = includedObjects;
		}

		public Torvolio.CyCore.Collections.BaseObjectCollList GetObjectList(Torvolio.PlugIns.ItemList.ItemListSearchOptions searchOptions)
		{
			this.objectList = new Torvolio.CyCore.Collections.BaseObjectCollList();
			// The building and story cases only gather foils here; the loop after the switch
			// filters the contents of those foils.
			System.Collections.ArrayList arrayLists = new System.Collections.ArrayList();
			Torvolio.CaltaRa.Model.BEnvironment environment = Torvolio.CaltaRa.AECManager.GetEnvironment(this.document);
			switch (searchOptions)
			{
				case Torvolio.PlugIns.ItemList.ItemListSearchOptions.Buildings:
				{
					this.AddBuildingFoils(environment, arrayLists);
					break;
				}
				case Torvolio.PlugIns.ItemList.ItemListSearchOptions.CurrentBuilding:
				{
					foreach (Torvolio.CaltaRa.Model.BStory story in environment.CurrentBuilding.Stories)
					{
						foreach (Torvolio.CyCore.IBaseObject baseObject4 in story.Foils.BaseObjectList)
						{
							// Every child of a story's foil list is cast to BFoil, so a child of
							// another type throws InvalidCastException.
							Torvolio.CyCore.BFoil b1 = (Torvolio.CyCore.BFoil)baseObject4;
							arrayLists.Add(b1);
						}
					}
					break;
				}
				case Torvolio.PlugIns.ItemList.ItemListSearchOptions.CurrentStory:
				{
					foreach (Torvolio.CyCore.IBaseObject baseObject5 in environment.CurrentBuilding.CurrentStory.Foils.BaseObjectList)
					{
						Torvolio.CyCore.BFoil buildFoil1 = (Torvolio.CyCore.BFoil)baseObject5;
						arrayLists.Add(buildFoil1);
					}
					break;
				}
				case Torvolio.PlugIns.ItemList.ItemListSearchOptions.SelectedObjects:
				{
					foreach (Torvolio.CyCore.IBaseObject selectedObject in this.document.SelectedObjects)
					{
						Torvolio.CyCore.BaseObject cycBaseObject = (Torvolio.CyCore.BaseObject)selectedObject;
						// This loop has no break, unlike the foil loop below, so the object is
						// added once for each entry in includedTypes equal to its type.
						foreach (System.Type type1 in this.includedTypes)
						{
							if (type1 != cycBaseObject.GetType())
							{
								continue;
							}
							this.objectList.Add(cycBaseObject);
						}
					}
					// Returns early, so the selection is never combined with the foil scan below.
					return this.objectList;
				}
				// All falls through to the terrain scan and then also adds every building's foils,
				// so it covers terrain plus all stories.
				case Torvolio.PlugIns.ItemList.ItemListSearchOptions.All:
				case Torvolio.PlugIns.ItemList.ItemListSearchOptions.Terrain:
				{
					foreach (Torvolio.CyCore.IBaseObject baseObject in ((Torvolio.CyCore.BGroup)environment.Terrain.Foil).BaseObjectList)
					{
						Torvolio.CyCore.BaseObject cycBaseObject2 = (Torvolio.CyCore.BaseObject)baseObject;
						foreach (System.Type type in this.includedTypes)
						{
							if (type != cycBaseObject2.GetType())
							{
								continue;
							}
							this.objectList.Add(cycBaseObject2);
						}
					}
					if (searchOptions == Torvolio.PlugIns.ItemList.ItemListSearchOptions.All)
					{
						this.AddBuildingFoils(environment, arrayLists);
					}
					break;
				}
				// Adds no foils, so the returned list is empty.
				case Torvolio.PlugIns.ItemList.ItemListSearchOptions.User:
				{
					break;
				}
			}
			foreach (Object array in arrayLists)
			{
				foreach (Torvolio.CyCore.IBaseObject baseObjectColl in ((Torvolio.CyCore.BGroup)((Torvolio.CyCore.BFoil)array)).BaseObjectList)
				{
					Torvolio.CyCore.BaseObject cycBaseObject1 = (Torvolio.CyCore.BaseObject)baseObjectColl;
					foreach (System.Type type2 in this.includedTypes)
					{
						if (type2 != cycBaseObject1.GetType())
						{
							continue;
						}
						this.objectList.Add(cycBaseObject1);
						// Stops at the first matching type, so each foil object is added at most
						// once.
						break;
					}
				}
			}
			return this.objectList;
		}

		private void AddBuildingFoils(Torvolio.CaltaRa.Model.BEnvironment environment, System.Collections.ArrayList arrayLists)
		{
			foreach (BBuilding building in environment.Buildings)
			{
				foreach (Torvolio.CaltaRa.Model.BStory story in building.Stories)
				{
					foreach (Torvolio.CyCore.IBaseObject baseObject2 in story.Foils.BaseObjectList)
					{
						Torvolio.CyCore.BFoil buildFoil = (Torvolio.CyCore.BFoil)baseObject2;
						arrayLists.Add(buildFoil);
					}
				}
			}
		}
	}

	internal class CsvTableReader
	{
		private string fileName = string.Empty;

		public CsvTableReader(string fileName)
		{
			this.fileName = fileName;
		}

		/// <summary>
		/// Reads the first line as typed column headers and each following line as one row, split
		/// on ';'. Any failure shows a message and returns whatever table was built so far.
		/// </summary>
		public DataTable Read()
		{
			DataTable dataTable = new DataTable();
			try
			{
				FileInfo fileInfo = new FileInfo(this.fileName);
				FileStream fileStream = fileInfo.OpenRead();
				Encoding encoding = Encoding.Default;
				using (StreamReader streamReader = new StreamReader(fileStream, encoding))
				{
					// An empty file makes this null, so Split throws and the outer catch returns a
					// table with no columns.
					string str = streamReader.ReadLine();
					string[] strArrays = str.Split(new char[] { ';' });
					for (int i = 0; i < (int)strArrays.Length; i++)
					{
						string str1 = strArrays[i];
						Type type = typeof(string);
						// The prefix sets the column type. "#Qty" becomes an int column named
						// "Qty", and "#.#Price" becomes ".#Price" after the first Remove, then a
						// double column named "Price".
						if (str1.StartsWith("#"))
						{
							str1 = str1.Remove(0, 1);
							if (!str1.StartsWith(".#"))
							{
								type = typeof(int);
							}
							else
							{
								type = typeof(double);
								str1 = str1.Remove(0, 2);
							}
						}
						DataColumn dataColumn = new DataColumn(str1, type);
						dataTable.Columns.Add(dataColumn);
					}
					while ((str = streamReader.ReadLine()) != null)
					{
						strArrays = str.Split(new char[] { ';' });
						DataRow dataRow = dataTable.NewRow();
						for (int j = 0; j < (int)strArrays.Length; j++)
						{
							// Fields beyond the header's column count are ignored; a line with
							// fewer fields leaves its remaining columns unset.
							if (j > dataTable.Columns.Count - 1)
							{
								continue;
							}
							// An empty numeric field becomes 0, and text that fails to convert
							// becomes -1. For int columns, the Int64 result must also fit the
							// Int32 column, or the store fails and lands in the catch.
							try
							{
								if (dataTable.Columns[j].DataType == typeof(int))
								{
									if (strArrays[j] == string.Empty)
									{
										dataRow[j] = 0;
									}
									else
									{
										dataRow[j] = Convert.ToInt64(strArrays[j]);
									}
								}
								if (dataTable.Columns[j].DataType == typeof(double))
								{
									if (strArrays[j] == string.Empty)
									{
										dataRow[j] = 0;
									}
									else
									{
										dataRow[j] = Convert.ToDouble(strArrays[j]);
									}
								}
							}
							catch
							{
								dataRow[j] = -1;
							}
							// String columns receive the raw field text, including an empty
							// string.
							if (dataTable.Columns[j].DataType != typeof(string))
							{
								continue;
							}
							dataRow[j] = strArrays[j];
						}
						dataTable.Rows.Add(dataRow);
					}
				}
			}
			catch (Exception exception1)
			{
				Exception exception = exception1;
				// This catches missing or unreadable files as well as malformed headers.
				MessageBox.Show(exception.Message);
			}
			return dataTable;
		}
	}

	internal class ItemListReportWriter : Torvolio.CaltaRa.AECReportWriter
	{
		private Torvolio.CyCore.Collections.BaseObjectCollList objects;

		private Torvolio.PlugIns.ItemList.ItemListReportData reportData;

		public ItemListReportWriter(Torvolio.CyCore.Collections.BaseObjectCollList objects, Torvolio.PlugIns.ItemList.ItemListReportData itemListReportData, bool oldVersion) : base(itemListReportData, oldVersion)
		{
			this.objects = objects;
			this.reportData = itemListReportData;
		}

		/// <summary>
		/// Builds exportTable with a count column followed by the data file's columns, fills it
		/// with one row per distinct mesh file name, then delegates output to the base writer.
		/// </summary>
		public override Torvolio.CyCore.Export.ExportError Write(Torvolio.CyCore.Export.ExportMode exportMode)
		{
			// In Export mode a false result from GetExportFile ends the call with UserInput before
			// any file is read.
			if (exportMode == Torvolio.CyCore.Export.ExportMode.Export && !this.GetExportFile())
			{
				return Torvolio.CyCore.Export.ExportError.UserInput;
			}
			DataTable dataTable = new DataTable();
			DataRow[] dataRowArray = new DataRow[0];
			string executablePath = Application.ExecutablePath;
			try
			{
				executablePath = Path.GetDirectoryName(executablePath);
				// DataFile is resolved relative to the executable's directory.
				executablePath = Path.Combine(executablePath, this.reportData.DataFile);
				// Read reports its own errors and returns an empty table, so this catch only sees
				// failures from building the path.
				dataTable = (new CsvTableReader(executablePath)).Read();
			}
			catch
			{
				return Torvolio.CyCore.Export.ExportError.IO;
			}
			this.exportTable = new DataTable();
			// The count column sits at index 0, so every data-file column i lands at export index
			// i + 1.
			DataColumn dataColumn = new DataColumn(Torvolio.PlugIns.ItemList.ResourceHelper.GetString("strNumber"), typeof(int));
			this.exportTable.Columns.Add(dataColumn);
			// With no data-file columns, for example when the file could not be read, a fixed
			// layout of five columns is used instead.
			if (dataTable.Columns.Count != 0)
			{
				foreach (DataColumn column in dataTable.Columns)
				{
					this.exportTable.Columns.Add(new DataColumn(column.ColumnName, column.DataType));
				}
			}
			else
			{
				DataColumn dataColumn1 = new DataColumn(Torvolio.PlugIns.ItemList.ResourceHelper.GetString("strColunmFileName"), typeof(string));
				this.exportTable.Columns.Add(dataColumn1);
				DataColumn dataColumn2 = new DataColumn(Torvolio.PlugIns.ItemList.ResourceHelper.GetString("strColumnName"), typeof(string));
				this.exportTable.Columns.Add(dataColumn2);
				DataColumn dataColumn3 = new DataColumn(Torvolio.PlugIns.ItemList.ResourceHelper.GetString("strColunmArticleNumber"), typeof(string));
				this.exportTable.Columns.Add(dataColumn3);
				DataColumn dataColumn4 = new DataColumn(Torvolio.PlugIns.ItemList.ResourceHelper.GetString("strColumnDescr"), typeof(string));
				this.exportTable.Columns.Add(dataColumn4);
				DataColumn dataColumn5 = new DataColumn(Torvolio.PlugIns.ItemList.ResourceHelper.GetString("strColumnPrice"), typeof(double));
				this.exportTable.Columns.Add(dataColumn5);
			}
			foreach (Torvolio.CyCore.IBaseObject baseObject in this.objects)
			{
				Torvolio.CyCore.BaseObject cycBaseObject = (Torvolio.CyCore.BaseObject)baseObject;
				if (!(cycBaseObject is BMeshObject))
				{
					continue;
				}
				MeshObjectProperties meshObjectProperty = cycBaseObject.Properties.GetTypedObject(typeof(MeshObjectProperties)) as MeshObjectProperties;
				dataRowArray = new DataRow[0];
				if (dataTable.Columns.Count > 0 && meshObjectProperty != null)
				{
					// The data file's first column is matched against the mesh's file name. Single
					// quotes are doubled for DataTable.Select, so a'b.cyg becomes the filter value
					// 'a''b.cyg'.
					string str = string.Concat(dataTable.Columns[0].ColumnName, " = '", (Path.GetFileName(meshObjectProperty.FileName) ?? string.Empty).Replace("'", "''"), "'");
					dataRowArray = dataTable.Select(str);
				}
				bool flag = false;
				if (meshObjectProperty != null)
				{
					// Export column 1 holds either the copied first data-file column or the file
					// name, so this finds an earlier row for the same file.
					string columnName = string.Concat(exportTable.Columns[1].ColumnName, " = '", (Path.GetFileName(meshObjectProperty.FileName) ?? string.Empty).Replace("'", "''"), "'");
					var dataRowArray1 = this.exportTable.Select(columnName);
					// Three meshes sharing chair.cyg produce one row: the first adds a row with
					// count 1, and the next two raise it to 2 and then 3.
					if (dataRowArray1.Length == 1)
					{
						dataRowArray1[0][0] = Convert.ToInt32(dataRowArray1[0][0]) + 1;
						flag = true;
					}
				}
				if (flag)
				{
					continue;
				}
				DataRow dataRow = this.exportTable.NewRow();
				dataRow[0] = 1;
				if (dataRowArray.Length != 0)
				{
					// Copies the whole matching data-file row; only the first match is used when
					// the file lists a name more than once.
					for (int i = 0; i < dataTable.Columns.Count; i++)
					{
						dataRow[i + 1] = dataRowArray[0][i];
					}
				}
				else if (meshObjectProperty != null)
				{
					dataRow[1] = Path.GetFileName(meshObjectProperty.FileName);
				}
				// An unset column holds DBNull, whose ToString() is empty, so this also covers
				// columns the data file did not supply.
				if (dataRow[2].ToString() == string.Empty)
				{
					if (meshObjectProperty != null && meshObjectProperty.ObjectInfo != null)
					{
						// Every info chunk is decoded, and the product of the last one that
						// decodes wins.
						foreach (FileChunk chunk in meshObjectProperty.ObjectInfo)
						{
							if (chunk.ChunkID != TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
							{
								continue;
							}
							CygFileInfo cygFileInfo = CygFile.DecodeInfoChunk(chunk);
							if (cygFileInfo == null)
							{
								continue;
							}
							dataRow[2] = cygFileInfo.Product;
						}
					}
					// If no product name was found, column 2 falls back to the file name.
					if (dataRow[2].ToString() == string.Empty && meshObjectProperty != null)
					{
						dataRow[2] = Path.GetFileName(meshObjectProperty.FileName);
					}
				}
				this.exportTable.Rows.Add(dataRow);
			}
			// Checked after the loop, so a non-empty list containing no mesh objects still reaches
			// base.Write with an empty table.
			if (this.objects.Count == 0)
			{
				MessageBox.Show(Torvolio.PlugIns.ItemList.ResourceHelper.GetString("strNoObject"));
				return Torvolio.CyCore.Export.ExportError.IO;
			}
			return base.Write(exportMode);
		}

		/// <summary>
		/// Returns the report data given to the constructor, which is the same object passed to the
		/// base writer.
		/// </summary>
		public override Torvolio.CyCore.Export.ReportData Props
		{
			get
			{
				return this.reportData;
			}
		}
	}
}
