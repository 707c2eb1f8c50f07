using System;
using System.Data;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyGUI.Drawing
{
	/// <summary>
	/// Contains information about dash patterns used by the line style
	/// <see cref="CyVisu.CyLineStyle">CyLineStyle</see>.
	/// </summary>
    /// <seealso cref="System.ICloneable"/>
	[Serializable()]
	public class LineData : ICopyable<LineData>, System.ICloneable, ISerializable
	{
		#region Field variables
		private string mName = String.Empty;
		private float[] mLinePattern;
        private static LineData mDefaultLine;
        private bool mIsPreDefined;
        private bool mFixedLength = false;
        private double[] mFixedPattern;
        private Guid mLineGuid;
		#endregion

        /// <summary>
        /// Builds a line from a stored configuration category; each missing option falls back to
        /// the default given here, so a partial category still yields a usable line.
        /// </summary>
        public LineData(CyConfigCategory cat, bool isPreDefined)
        {

            mIsPreDefined = isPreDefined;
            mName = cat.GetValue("Name", Resources.Strings.strUserLine);

            // The pattern is stored as whole numbers and widened to float here; Write truncates
            // back to int, so fractional dash lengths do not survive a save and reload.
            var pattern = cat.GetValue<int[]>("Pattern", new int[] { 1, 1 });
            mLinePattern = new float[pattern.Length];
            Array.Copy(pattern, mLinePattern, pattern.Length);

            // Fixed-length pattern in millimetres, read separately from the integer pattern so
            // fractional lengths are kept.
            mFixedPattern = (double[])cat.GetValue<double[]>("FixedPattern", new double[] { 1, 1 });
            mFixedLength = (bool)cat.GetValue<bool>("FixedLength", false);

            IsDefault = (bool)cat.GetValue<bool>("IsDefault", true);
            // A category without a stored id gets a fresh one on every load, so such a line's id
            // is not stable across loads until it is written back.
            mLineGuid = (Guid)cat.GetValue<Guid>("LineGuid", Guid.NewGuid());
        }

		#region Constructors
		/// <summary>
		/// Default Constructor
		/// </summary>
		public LineData()
		{
            // Each new line gets its own id; copies made through CopyValuesTo keep the source's id
            // instead.
            mLineGuid = Guid.NewGuid();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="source">line type to copy</param>
		public LineData(LineData source)
		{
			// uses CopyValuesTo function to copy parameters
            source.CopyValuesTo(this);
		}
		#endregion Constructors

        #region Serialization Constructors
        protected LineData(SerializationInfo info, StreamingContext context)
        {
            // Any failure while reading leaves the remaining fields at their defaults, including
            // an empty id.
            try
            {
                mName = info.GetString("name");
                mLinePattern = info.GetValue("userLinePattern", typeof(float[])) as float[];
                mIsPreDefined = (bool)info.GetBoolean("isPreDefined");
                mFixedPattern = info.GetValue("userFixedLinePattern", typeof(double[])) as double[];
                mFixedLength = info.GetBoolean("fixedLength");
                mLineGuid = (Guid)info.GetValue("lineGuid", typeof(Guid));
            }
            catch (Exception)
			{
            }
		}
        #endregion Serialization Constructors

		#region Public properties
		/// <summary>
		/// User line pattern.
		/// </summary>
		public float[] UserLinePattern
		{
			get
			{
				return mLinePattern;
			}
			set
			{
				mLinePattern = value;
			}
		}

        /// <summary>
        /// User fixed length line pattern.
        /// Pattern in form [space;line;space;line;...] [mm]
        /// </summary>
        public double[] UserFixedLinePattern
        {
            get
            {
                return mFixedPattern;
            }
            set
            {
                mFixedPattern = value;
            }
        }

		/// <summary>
		/// Name of line.
		/// </summary>
		public string Name
		{
			get
			{
				return mName;
			}
			set
			{
				mName = value;
			}
		}

        /// <summary>
        /// Default line
        /// </summary>
        public static LineData Default
        {
            get
            {
                // Lazily created shared instance; every caller receives the same object, so
                // changes made through it are seen by all callers.
                if (mDefaultLine == null)
                {
                    mDefaultLine = new LineData();
                }
                return mDefaultLine;
            }
        }

        /// <summary>
        /// Whether pattern is predefined or not.
        /// </summary>
        public bool IsPreDefined
        {
            get { return mIsPreDefined; }
            set { mIsPreDefined = value; }
        }

        /// <summary>
        /// If this is set this pattern length remains constant
        /// </summary>
        /// <remarks>For backward compatibility is default false</remarks>
        public bool FixedLength
        {
            get
            {
                return mFixedLength;
            }
            set
            {
                mFixedLength = value;
            }
        }

        #region IsDefault
        /// <summary>
        /// Default line
        /// </summary>
        public bool IsDefault { get; set; } = true;
        #endregion

        public Guid LineGuid
        {
            get { return mLineGuid; }
            set { mLineGuid = value; }
        }
		#endregion Public properties

        /// <summary>
        /// Appends this line as a new child "LayoutN" under the category, where N is the first
        /// index not yet taken, so repeated writes never overwrite an existing layout.
        /// </summary>
        public void Write(CyConfigCategory category)
        {
            int count = 0;
            // Probes Layout0, Layout1, ... until a name is free; with Layout0 and Layout1 present
            // the new category becomes Layout2.
            while (category.Categories.FindCategory("Layout" + count.ToString()) != null)
            {
                count++;
            }

            var cat = new CyConfigCategory("Layout" + count.ToString());

            var option = new CyConfigOption() { ItemName = "Name" };
            option.Value = this.mName;

            cat.Options.Add(option);

            if (mLinePattern != null)
            {
                option = new CyConfigOption() { ItemName = "Pattern" };
                // The type is set explicitly so the array is stored as integers, matching the
                // int[] read in the configuration constructor.
                option.ValueType = CyConfigValueType.Int32Array;

                int[] values = new int[mLinePattern.Length];
                for (int i = 0; i < mLinePattern.Length; i++)
                {
                    // The cast truncates toward zero, for example 2.7 is stored as 2.
                    values[i] = (int)mLinePattern[i];
                }

                option.Value = values;
                cat.Options.Add(option);
            }

            if (mFixedPattern != null)
            {
                option = new CyConfigOption() { ItemName = "FixedPattern" };
                option.Value = mFixedPattern;
                cat.Options.Add(option);
            }

            option = new CyConfigOption() { ItemName = "FixedLength" };
            option.Value = mFixedLength;
            cat.Options.Add(option);

            option = new CyConfigOption() { ItemName = "IsDefault" };
            option.Value = IsDefault;
            cat.Options.Add(option);

            option = new CyConfigOption() { ItemName = "LineGuid" };
            // An empty id is replaced before saving, so every written layout carries a non-empty
            // id that later loads will keep.
            if (mLineGuid == Guid.Empty)
            {
                mLineGuid = Guid.NewGuid();
            }
            option.Value = mLineGuid;
            cat.Options.Add(option);

            category.Categories.Add(cat);


        }

        /// <summary>
        /// Calculates pattern from fixed length
        /// </summary>
        /// <param name="penWidth"> pen width</param>
        /// <returns>line pattern</returns>
        public float[] GetRealPattern(float penWidth)
        {
            // Without a fixed length, or with a zero pen width, the stored pattern array itself is
            // returned, not a copy, so callers must not modify it.
            if (!FixedLength)
            {
                return mLinePattern;
            }

            if (penWidth == 0.0f)
            {
                return mLinePattern;
            }

            // Only with a fixed length and a non-zero pen width is a copy made.
            float[] retVal = new float[mLinePattern.Length];
            Array.Copy(mLinePattern, retVal, mLinePattern.Length);

            return UserLinePattern;
        }

		/// <summary>
		/// Default Pen width
		/// </summary>
		public static float DefaultPenWidth = 0.25f;

		/// <summary>
		/// Copies the values of the current instance to another instance.
		/// </summary>
		/// <param name="destination">line type to copy the parameters to</param>
		public void CopyValuesTo(LineData destination)
		{
			// Null is rejected before the self check, so a null argument always throws.
			if (destination == null)
			{
                throw new BaseArgumentNullException("destination");
			}

			// check for copying to the same pattern
			if (destination == this)
			{
				return;
			}

			// perform actual copying operation
			PerformCopyingOperation(destination);
		}

        /// <summary>
		/// Copies the values of another instance to the current instance.
		/// </summary>
		/// <param name="source">line type to copy the parameters from</param>
		public void CopyValuesFrom(LineData source)
		{
            if (source == null)
			{
                throw new BaseArgumentNullException("source");
			}

			// check for copying from the same pattern
			if (source == this)
			{
				return;
			}

			source.CopyValuesTo(this);
		}

		#region Private copy helper method. Will throw if a given source or destination is null
		/// <summary>
		/// Performs actual copying operation.
		/// </summary>
		/// <param name="destination">line type to copy the parameters to</param>
		private void PerformCopyingOperation(LineData destination)
		{
			// Arrays are copied element by element so the destination does not share them with the
			// source; a null source array leaves the destination's array unchanged.
			destination.mName = this.mName;

			if (this.mLinePattern != null)
			{
				destination.UserLinePattern = new float[this.mLinePattern.Length];
				Array.Copy(this.mLinePattern, destination.mLinePattern, this.mLinePattern.Length);
			}

            if (this.mFixedPattern != null)
            {
                destination.mFixedPattern = new double[this.mFixedPattern.Length];
                Array.Copy(this.mFixedPattern, destination.mFixedPattern, this.mFixedPattern.Length);
            }

            destination.mIsPreDefined = this.mIsPreDefined;
            destination.mFixedLength = this.mFixedLength;
            destination.IsDefault = this.IsDefault;
            // The id is copied too, so a copy or clone counts as the same line.
            destination.mLineGuid = this.mLineGuid;
		}
		#endregion
        #region Clone
        /// <inheritdoc/>
        public object Clone()
        {
            return new LineData(this);
        }
        #endregion

        #region GetObjectData
        /// <summary>
        /// Implementation of ISerializable interfae to serialize instance.
        /// </summary>
        /// <param name="info">serialization info</param>
        /// <param name="context">streaming context</param>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("name", mName);
            info.AddValue("isPreDefined", mIsPreDefined);
            info.AddValue("userLinePattern", mLinePattern);
            info.AddValue("userFixedLinePattern", mFixedPattern);
            info.AddValue("fixedLength", mFixedLength);
            info.AddValue("lineGuid", mLineGuid);

        }
        #endregion
    }
}
