/*
 * Holds four verge settings for a dialog: visible length, the rafter's distance to the wall and to
 * the verge line, and the purlin head type. The values can be copied between instances, cloned and
 * serialized through SerializationInfo using four fixed key names. ReadDefaults and WriteDefaults
 * load and store the same values as defaults under a "VergeDetailProperties" subcategory of the
 * configuration.
 */
using System;
using System.Windows.Forms;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

using Torvolio.CyCore;

using Torvolio.CyCatalog;

using Torvolio.CyVisu;
using Torvolio.CyGUI.Base;

using Torvolio.CaltaRa.Elements.Roof;

using Torvolio.CyNcStruct;

namespace Torvolio.CaltaRa.Elements.Roof
{
	#region VergeDetailProperties

	[Serializable()]
	public class VergeDetailsProperties : CyDialogData, ICyDialogDefaultsProvider
	{
		#region Declarations

		#region member variables

		/// <summary>
		/// No initializers, so the values stay zero or default until they are copied, deserialized
		/// or read from defaults.
		/// </summary>
		private double mVisibleLength;
		private double mDistanceRafterWall;
		private double mDistanceRafterVergeLine;
		private PurlinHeadType mHeadType;

		#endregion

		#endregion
		#region Constructors

		public VergeDetailsProperties()
		{
		}
		
		/// <summary>
		/// copy constructor
		/// </summary>
		/// <param name="source"></param>
		public VergeDetailsProperties(VergeDetailsProperties source)
		{
			CopyValuesFrom(source);
		}
		#endregion
		#region Ctor for Serialization
		/// <summary>
		/// Reads the same four keys that GetObjectData writes. Renaming a key in only one of the
		/// two places makes GetValue throw when loading.
		/// </summary>
		protected VergeDetailsProperties(SerializationInfo info, StreamingContext context)
		{
			mVisibleLength = (double)info.GetValue("VisibleLength", typeof(double));
			mDistanceRafterWall = (double)info.GetValue("DistanceRafterWall", typeof(double));
			mDistanceRafterVergeLine = (double)info.GetValue("DistanceRafterVergeLine", typeof(double));
			mHeadType = (PurlinHeadType)info.GetValue("HeadType",typeof(PurlinHeadType));

		}
		#endregion

		#region Methods

		#region Public

		public override void CopyValuesFrom(CyDialogData source)
		{
			// Any source that is not a VergeDetailsProperties, null included, throws before any
			// field changes.
			VergeDetailsProperties sourceProps = source as VergeDetailsProperties;
			if (sourceProps == null)
			{
				throw new BaseArgumentNullException("sourceProps");
			}
			this.mVisibleLength = sourceProps.VisibleLength;
			this.mDistanceRafterWall = sourceProps.DistanceRafterWall;
			this.mDistanceRafterVergeLine = sourceProps.DistanceRafterVergeLine;
			this.mHeadType = sourceProps.HeadType;
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			// Same check on destination; the exception names destinationProps.
			VergeDetailsProperties destinationProps = destination as VergeDetailsProperties;
			if (!(destination is VergeDetailsProperties))
			{
				throw new BaseArgumentNullException("destinationProps");
			}
			destinationProps.VisibleLength = this.mVisibleLength;
			destinationProps.DistanceRafterWall = this.mDistanceRafterWall;
			destinationProps.DistanceRafterVergeLine = this.mDistanceRafterVergeLine;
			destinationProps.HeadType = this.mHeadType;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("VisibleLength", this.mVisibleLength);
			info.AddValue("DistanceRafterWall", this.mDistanceRafterWall);
			info.AddValue("DistanceRafterVergeLine", this.mDistanceRafterVergeLine);
			info.AddValue("HeadType", this.mHeadType);
		}

		public override object Clone()
		{
			// Uses the copy constructor, so the clone gets its own copy of all four values.
			return new VergeDetailsProperties(this);
		}

		#region ICyDialogDefaultsProvider

		/// <summary>
		/// implementation of ICyDialogDefaultsProvider
		/// </summary>
		/// <param name="eventArgs"></param>
		/// <returns></returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Returns false when there is no category or any of the four options is missing; a
			// missing option leaves its field unchanged. A missing "VergeDetailProperties"
			// subcategory reads nothing and still returns true.
			bool result = true;
			if (eventArgs.ConfigCategory == null) // no appropriate category
			{
				result = false;
			}
			else
			{
				CyConfigCategory categoryVerge = eventArgs.ConfigCategory.FindCategory("VergeDetailProperties");
				if (categoryVerge != null)
				{
					CyConfigOption optionVisibleLength = categoryVerge.Options["VisibleLength"];
					if (optionVisibleLength == null)
					{
						result = false;
					}
					else
					{
						// An option present with a null value falls back to 0.1; HeadType instead
						// falls back to its default value.
						this.mVisibleLength = (optionVisibleLength.Value == null) ? 0.1d : (double)optionVisibleLength.Value;
					}

					optionVisibleLength = categoryVerge.Options["DistanceRafterWall"];
					if (optionVisibleLength == null)
					{
						result = false;
					}
					else
					{
						this.mDistanceRafterWall = (optionVisibleLength.Value == null) ? 0.1d : (double)optionVisibleLength.Value;
					}

					optionVisibleLength = categoryVerge.Options["DistanceRafterVergeLine"];
					if (optionVisibleLength == null)
					{
						result = false;
					}
					else
					{
						this.mDistanceRafterVergeLine = (optionVisibleLength.Value == null) ? 0.1d : (double)optionVisibleLength.Value;
					}

					optionVisibleLength = categoryVerge.Options["HeadType"];
					if (optionVisibleLength == null)
					{
						result = false;
					}
					else
					{
						this.mHeadType = (optionVisibleLength.Value == null) ? default(PurlinHeadType) :(PurlinHeadType)optionVisibleLength.Value;
					}

				}

			}
			return result;
		}

		/// <summary>
		/// implementation of ICyDialogDefaultsProvider
		/// </summary>
		/// <param name="eventArgs"></param>
		/// <returns></returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Creates the subcategory if it is missing. The true flag on each option lookup
			// creates the option when absent.
			bool result = true;
			if (eventArgs.ConfigCategory == null)
			{
				result = false;
			}
			else
			{
				CyConfigCategory categoryVerge = eventArgs.ConfigCategory.FindCategory("VergeDetailProperties");
				if (categoryVerge == null)
				{
					categoryVerge = new CyConfigCategory("VergeDetailProperties");
					eventArgs.ConfigCategory.Categories.Add(categoryVerge);
				}

				// and write values

				CyConfigOption optionVisibleLength = categoryVerge.Options["VisibleLength", true];
				// Every option found or created receives the current value.
				if (optionVisibleLength != null)
				{
					optionVisibleLength.Value = mVisibleLength;
				}

				optionVisibleLength = categoryVerge.Options["DistanceRafterWall", true];
				if (optionVisibleLength != null)
				{
					optionVisibleLength.Value = mDistanceRafterWall;
				}

				optionVisibleLength = categoryVerge.Options["DistanceRafterVergeLine", true];
				if (optionVisibleLength != null)
				{
					optionVisibleLength.Value = mDistanceRafterVergeLine;
				}

				optionVisibleLength = categoryVerge.Options["HeadType", true];
				if (optionVisibleLength != null)
				{
					// The head type is stored as its int value.
					optionVisibleLength.Value = (int)mHeadType;
				}

				// The result is whatever PersistChanges reports, so a failed save returns false
				// even though the options were updated in memory.
				result = eventArgs.ConfigCategory.Configuration.PersistChanges();
			}

			return result;
		}
		#endregion

		#endregion
		#region Protected
		#endregion
		#region Private
		#endregion

		#endregion

		#region Properties

		#region Public

		public double VisibleLength
		{
			get { return this.mVisibleLength; }
			set { this.mVisibleLength = value; }
		}
		public double DistanceRafterWall
		{
			get { return this.mDistanceRafterWall; }
			set { this.mDistanceRafterWall = value; }
		}
		public double DistanceRafterVergeLine
		{
			get { return this.mDistanceRafterVergeLine; }
			set { this.mDistanceRafterVergeLine = value; }
		}
		public PurlinHeadType HeadType
		{
			get { return this.mHeadType; }
			set { this.mHeadType = value; }
		}

		#endregion
		#region Protected
		#endregion
		#region Private
		#endregion

		#endregion

	}
	#endregion
}
