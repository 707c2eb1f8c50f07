/*
 * Holds the choices of a new-plan wizard page: the room shape, wall height, wall depth, whether
 * dimensions are inner, and one list of wall lengths per shape. The constructor seeds these from
 * the base wall and story properties and builds every shape's default list, and AddWizardPages
 * hands this same instance to a NewPlanPage for editing. GetInvalidDimensionIndexes checks the
 * current shape's list, and BuildOutline turns it into a closed polygon. ReadDefaults and
 * WriteDefaults load and persist the values through a configuration category, while Clone and
 * CopyValuesTo copy them between instances.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Views;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.PlugIns.StartWizard
{
	public class NewPlanData : CyDialogData, ICyWizardPageProvider, ICyDialogDefaultsProvider
	{
		public NewPlanData()
		{
			BasePropertiesCollList wallPropertiesCollection = Application.BaseProps.FindBasePropertiesList(typeof(Torvolio.CaltaRa.Elements.BaseWall));
			BaseWallProperties wallProperties = wallPropertiesCollection.GetTypedObject(typeof(BaseWallProperties)) as BaseWallProperties;
			BasePropertiesCollList storyPropertiesCollection = Application.BaseProps.FindBasePropertiesList(typeof(BStory));
			StoryProperties storyProperties = storyPropertiesCollection.GetTypedObject(typeof(Torvolio.CaltaRa.Model.StoryProperties)) as StoryProperties;
			// Field initializers have already run at this point, so m_length is set and
			// m_wallDimensions is empty. SetAllWallLength uses Dictionary.Add, which throws on a
			// duplicate key, so it can only fill an instance once.
			SetAllWallLength(m_length,m_length);
			
			// Falls back to 0.365 when no base wall list entry exists or the entry is not a
			// BaseWallProperties; the height falls back to 2.8 in the same way.
			m_depth = wallProperties?.Thickness ?? 0.365;
			m_height = storyProperties?.Height ?? 2.8;
			m_saveSettings = true;
		}

		private RoomType m_roomType;
		private double m_height;
		private double m_depth;
		private bool m_innerDimensions;
		private Dictionary<RoomType, List<double>> m_wallDimensions = new Dictionary<RoomType, List<double>>();
		private bool m_saveSettings;
		/// <summary>
		/// Takes 11.8872 when the second unit's presentation ID is 4, and 12.0 for any other ID.
		/// </summary>
		private double m_length = 
			(Application.Settings.Unit.Units[1].PresentationDescription.ID == 4) ? 11.8872 : 12.0;

		private NewPlanData(NewPlanData ori)
		{
			// The target's field initializers run first and build a fresh empty dictionary and
			// m_length, and CopyValues then replaces that dictionary.
			CopyValues(ori, this);
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			NewPlanData nv = destination as NewPlanData;
			// A destination of any other type is silently ignored.
			if (nv == null)
				return;
			CopyValues(this, nv);
		}

		public override object Clone()
		{
			return new NewPlanData(this);
		}

		public bool AddWizardPages(CyWizardPageArgs args)
		{
			if (args == null)
				return false;
			NewPlanPage page = new NewPlanPage();
			// The page gets this instance itself, not a clone, so edits on the page land directly
			// in these fields.
			page.SetDataReference(this);
			args.WizardDialog.AddWizardPage(page);
			return true;
		}

		internal double Height
		{
			get { return m_height; }
			set { m_height = value; }
		}

		internal double WallDepth
		{
			get { return m_depth; }
			set { m_depth = value; }
		}

		internal bool InnerDimensions
		{
			get { return m_innerDimensions; }
			set { m_innerDimensions = value; }

		}

		internal RoomType RoomType
		{
			get { return m_roomType; }
			set { m_roomType = value; }
		}

		internal Dictionary<RoomType, List<double>> WallDimensions
		{
			get { return m_wallDimensions; }
			set { m_wallDimensions = value; }
		}

		internal List<double> CurrentDimensions
		{
			get 
			{ 
				List<double> dimensions;
				// TryGetValue leaves the result null when the current room type has no list.
				// Otherwise the live list is returned, so changing its items changes the stored
				// dimensions.
				m_wallDimensions.TryGetValue(m_roomType, out dimensions);
				return dimensions;
			}
		}

		internal bool SaveSettings
		{
			get { return m_saveSettings; }
			set { m_saveSettings = value; }
		}

		private static void CopyValues(NewPlanData source, NewPlanData dest)
		{
			dest.m_roomType = source.m_roomType;
			dest.m_height = source.m_height;
			dest.m_depth = source.m_depth;
			dest.m_innerDimensions = source.m_innerDimensions;
			// The new dictionary holds the same List objects as the source, so edits to list items
			// are shared between both instances.
			dest.m_wallDimensions = new Dictionary<RoomType, List<double>>(source.m_wallDimensions);
			dest.m_saveSettings = source.m_saveSettings;
		}

		/// <summary>
		/// sets up the default wall dimensions of each room type, derived from the given length (of current unit)
		/// </summary>
		public void SetAllWallLength(double length,double depth)
		{
			// set up rooms
			List<double> l = new List<double>(5);
			// Worked example with length 12 and depth 12: Rectangle gets [12,12,0,0,0] and
			// LShapedLeft gets [12,6,6,6,0]. LShapedRight gets [12,12,6,6,0], UShaped gets
			// [12,12,6,6,3], and Porched gets [12,8,3,6,3]. Only the Rectangle entry uses depth.
			// Each stored list is a copy, so reusing l and r afterwards leaves earlier entries
			// unchanged.
			l.Add(length); l.Add(depth); l.Add(0.0); l.Add(0.0); l.Add(0.0);
			m_wallDimensions.Add(RoomType.Rectangle, new List<double>(l));
			l[1] = l[0] / 2; l[2] = l[0] / 2; l[3] = l[0] / 2;
			m_wallDimensions.Add(RoomType.LShapedLeft, new List<double>(l));
			List<double> r = new List<double>(5);
			r.Add(l[0]); r.Add(l[0]); r.Add(l[0] / 2); r.Add(l[0] / 2); r.Add(0.0);
			m_wallDimensions.Add(RoomType.LShapedRight, new List<double>(r));
			r[1] = r[0];
			r[2] = r[0] / 2; r[3] = r[0] / 2; r[4] = r[0] / 4;
			m_wallDimensions.Add(RoomType.UShaped, new List<double>(r));
			r[1] = r[0] * 2/3; r[2] = l[0] / 4; r[3] = r[0] / 2; r[4] = l[0] / 4;
			m_wallDimensions.Add(RoomType.Porched, new List<double>(r));
		}

		internal List<int> GetInvalidDimensionIndexes()
		{
			List<double> currentDimensions;
			// Assumes a list exists for the current room type; a missing list is null and fails on
			// indexing for every shape except Rectangle, which has no checks.
			m_wallDimensions.TryGetValue(m_roomType, out currentDimensions);

			List<int> limits = new List<int>();
			switch (m_roomType)
			{
				case RoomType.LShapedLeft:
					if (currentDimensions[3] >= currentDimensions[0])
						limits.Add(3);
					break;
				case RoomType.LShapedRight:
					if (currentDimensions[2] >= currentDimensions[0])
						limits.Add(2);
					if (currentDimensions[3] >= currentDimensions[1])
						limits.Add(3);
					break;
				case RoomType.Porched:
					// The porch width d3 plus offset d4 must stay below the total length d0, and
					// the larger of the two is flagged, or d4 on a tie. With [12,8,8,5,3], 8+5 is
					// 13 and 13 >= 12, so index 3 is flagged.
					if ((currentDimensions[3] + currentDimensions[4] >= currentDimensions[0]) && (currentDimensions[3] + currentDimensions[4] >= currentDimensions[0]))
					{
						if (currentDimensions[3] > currentDimensions[4])
							limits.Add(3);
						else
							limits.Add(4);
					}
					break;
				case RoomType.UShaped:
					if (currentDimensions[2] >= currentDimensions[1])
						limits.Add(2);
					// UShaped first checks that the notch depth d2 is below d1, then reuses the
					// Porched width check.
					goto case RoomType.Porched;
			}
			return limits;
		}

		internal Poly2 BuildOutline(bool baseline)
		{
			List<double> currentDimensions;
			m_wallDimensions.TryGetValue(m_roomType, out currentDimensions);

			Poly2 poly = new Poly2();
			poly.Points.Add(new Torvolio.CyMath.Vector2(0,0));
			// Every shape starts along the top edge from (0,0) to (d0,0), and the other shapes are
			// then built downward in negative y. With LShapedRight [12,12,6,6,0], the points are
			// (0,0),(12,0),(12,-12),(6,-12),(6,-6),(0,-6).
			poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[0], 0));

			switch (m_roomType)
			{
				case RoomType.Rectangle:
					poly.Points.Add(new Torvolio.CyMath.Vector2(poly.Points[1].x, currentDimensions[1]));		// bottomRight
					poly.Points.Add(new Torvolio.CyMath.Vector2(poly.Points[0].x, poly.Points[2].y));	// topLeft
					poly.Rotate(poly.GetCenter(), Math.PI/2);
					break;
				case RoomType.LShapedRight:
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[0], -currentDimensions[1]));	// bottomRight of rectangle
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[0] - currentDimensions[2], -currentDimensions[1]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[0] - currentDimensions[2], -currentDimensions[1] + currentDimensions[3]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(0, -currentDimensions[1] + currentDimensions[3]));
					poly.Rotate(poly.GetCenter(), -Math.PI/2);
					break;
				case RoomType.LShapedLeft:
					poly.Points.Add(new Torvolio.CyMath.Vector2(poly.Points[1].x,-currentDimensions[1]));	// bottomRight of invisible rectangle
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[3], poly.Points[2].y));
					poly.Points.Add(new Torvolio.CyMath.Vector2(poly.Points[3].x, poly.Points[2].y - currentDimensions[2]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(0, -currentDimensions[1] - currentDimensions[2]));
					poly.Rotate(poly.GetCenter(), -Math.PI/2);
					break;
				case RoomType.UShaped:
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[0], -currentDimensions[1]));    // bottomRight of invisible rectangle
					// With defaults [12,12,6,6,3], the notch runs from x=3 to x=9 and rises to
					// y=-6, cut into the bottom edge at y=-12. The Porched branch uses the same
					// points, but with -d1-d2 the part extends below the bottom edge instead.
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[4] + currentDimensions[3], -currentDimensions[1]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[4] + currentDimensions[3], -currentDimensions[1] + currentDimensions[2]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[4], -currentDimensions[1] + currentDimensions[2]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[4], -currentDimensions[1]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(0, -currentDimensions[1]));
					poly.Rotate(poly.GetCenter(), Math.PI / 2);
					break;
				case RoomType.Porched:
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[0], -currentDimensions[1]));    // bottomRight of invisible rectangle
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[4] + currentDimensions[3], -currentDimensions[1]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[4] + currentDimensions[3], -currentDimensions[1] - currentDimensions[2]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[4], -currentDimensions[1] - currentDimensions[2]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(currentDimensions[4], -currentDimensions[1]));
					poly.Points.Add(new Torvolio.CyMath.Vector2(0, -currentDimensions[1]));
					poly.Rotate(poly.GetCenter(), Math.PI / 2);
					break;
			}
			if (m_roomType != RoomType.Rectangle)
				poly.Revert();
			poly.Closed = true;
			// For the baseline, the outline moves by half the wall depth, positive when dimensions
			// are inner and negative otherwise. For example, a depth of 0.365 gives ±0.1825.
			// Without a baseline, only inner dimensions grow by the full depth.
			if (baseline)
			{
				if (m_innerDimensions)
					poly.Inflate(m_depth / 2);
				else
					poly.Inflate(-m_depth / 2);
			}
			else
			{
				if (m_innerDimensions)
					poly.Inflate(m_depth);
				// else no extra depth
			}
			// The rotation angles sum to zero for Rectangle, UShaped and Porched, and to a half
			// turn for both L shapes.
			poly.Rotate(poly.GetCenter(), -Math.PI / 2);	// recovers west-side 9 o'clock
			return poly;
		}

		/// <summary>
		/// Reads values from user configuration file for remembering user's last settings.
		/// </summary>
		/// <returns>True, if user settings were read successfully.</returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			Torvolio.PrilaZo.Configuration.CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory != null)
			{
				m_saveSettings = configCategory.GetValue<bool>("SaveSettings", true);
				m_roomType = configCategory.GetValue<RoomType>("TargetPath", RoomType.Rectangle);
				string[] names = Enum.GetNames(typeof(RoomType));
				foreach (string name in names)
				{
					// The key is "WallDimensions" plus the enum name, matching the key
					// WriteDefaults builds. A missing key keeps the constructor's defaults.
					double[] extent = configCategory.GetValue<double[]>("WallDimensions" + name, null);
					if (extent != null)
					{
						RoomType roomType = (RoomType)Enum.Parse(typeof(RoomType), name);
						// Removes the entry first so that Add cannot throw on a duplicate key. The
						// stored array is used without a length check, although the outline and
						// validity code read positions up to 4.
						m_wallDimensions.Remove(roomType);
						m_wallDimensions.Add(roomType, new List<double>(extent));
					}
				}
				StoryProperties storyProperties = new StoryProperties();
				// The height fallback comes from a fresh StoryProperties that has read its own
				// stored defaults.
				storyProperties.ReadDefaults(new CyDialogDefaultsEventArgs(storyProperties, false));
				m_height = configCategory.GetValue<double>("Height", storyProperties?.Height ?? 2.8);

				BasePropertiesCollList wallPropertiesCollection = Application.BaseProps.FindBasePropertiesList(typeof(Torvolio.CaltaRa.Elements.BaseWall));
				BaseWallProperties wallProperties = wallPropertiesCollection.GetTypedObject(typeof(BaseWallProperties)) as BaseWallProperties;
				m_depth = configCategory.GetValue<double>("WallDepth", wallProperties?.Thickness ?? 0.365);
				m_innerDimensions = configCategory.GetValue<bool>("InnerDimensions", false);
			}

			// Returns true exactly when a category was given, whether or not any key was found.
			return configCategory != null;
		}

		/// <summary>
		/// Writes current parameters with default values to the user configuration file.
		/// </summary>
		/// <returns>True, if user settings were saved successfully.</returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			Torvolio.PrilaZo.Configuration.CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory == null)
				return false;

			// Writes one array for every room type present in the dictionary, so a later
			// ReadDefaults restores each shape separately.
			foreach (KeyValuePair<RoomType, List<double>> data in m_wallDimensions)
			{
				double[] extent = data.Value.ToArray();
				configCategory.SetValue("WallDimensions" + Enum.GetName(typeof(RoomType), data.Key), extent);
			}

			configCategory.SetValue("Height", m_height);
			configCategory.SetValue("WallDepth", m_depth);
			configCategory.SetValue("InnerDimensions", m_innerDimensions);
			configCategory.SetValue("SaveSettings", m_saveSettings);

			// The result reports whether the configuration could persist the changes.
			return configCategory.Configuration.PersistChanges();
		}
	}
}
