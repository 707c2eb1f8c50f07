/*
 * Loads a locale's map image from SolarMaps.resources in the application data folder by scanning
 * for the key "map" plus the upper-cased locale, so "de" looks up "mapDE". A missing file, an
 * absent key or a read error yields null, errors are logged, and the reader is closed in every
 * case.
 */
using System;
using System.Collections;
using System.IO;
using System.Resources;
using System.Drawing;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants
{
	public sealed class SolarResources
	{
		public static Image ReadMap( String locale )
		{
			IResourceReader reader = null;
			try
			{
				reader = new ResourceReader( MapFilePath );
				String key = String.Format( "map{0}", locale.ToUpper() );
				IDictionaryEnumerator i = reader.GetEnumerator();
				while ( i.MoveNext() )
				{
					if ( String.Compare( (String) i.Key, key ) == 0 )
					{
						return (Image) i.Value;
					}
				}
			}
			catch ( Exception ex )
			{
				Logging.Log( null, ex );
			}
			finally
			{
				if ( reader != null )
				{
					reader.Close();
					reader.Dispose();
				}
			}
			return null;
		}

		private static String MapFilePath
		{
			get
			{
				String filePath = Path.Combine( GlobalConfig.AppDataPath, "SolarMaps.resources" );
				return File.Exists( filePath ) ? filePath : null;
			}
		}
	}
}
