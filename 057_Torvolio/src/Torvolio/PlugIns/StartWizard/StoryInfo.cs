namespace Torvolio.PlugIns.StartWizard
{
    #region Using

    using System;
    using System.Collections.Generic;
    using Torvolio.PrilaZo;

    #endregion

    /// <summary>
    /// Describes a story information object (name and height)
    /// </summary>
    public class StoryInfo : IComparable<StoryInfo>
    {
        #region Fields

        private double height;
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="StoryInfo"/> class.
        /// </summary>
        /// <param name="storyName">Name of the story.</param>
        /// <param name="height">The height.</param>
        public StoryInfo(String storyName, double height)
        {
            Name = storyName;
            this.height = height;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public String Name
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the height.
        /// </summary>
        /// <value>The height.</value>
        public double Height
        {
            get
            {
                return height;
            }
            set
            {
                height = value;
            }
        }

        /// <summary>
        /// Gets or sets the height formatted(with unit).
        /// </summary>
        /// <value>The height formatted.</value>
        public string HeightFormatted
        {
            get
            {
                return GlobalConfig.Units[1].FormatValue(this.Height, true);
            }
            set
            {
                // Starts from the current height, so the value is kept if parsing fails.
                double storyHeight = this.height;
                try
                {
                    value = value.Replace(GlobalConfig.Units[1].PresentationDescription.Token, "");
                    storyHeight = Convert.ToDouble(value);
                }
                catch
                {
                    // Unparseable input is ignored silently and the height stays unchanged.
                    return;
                }
                // The presentation value is converted to the internal value. For example, with
                // Factor 100, "250" stores 2.5, and the getter formats it back through the same
                // unit 1.
                height = storyHeight / GlobalConfig.Units[1].PresentationDescription.Factor;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Searches a collection of <see cref="StoryInfo"/> for an entry with a given name
        /// </summary>
        /// <param name="infoList">in this collection search</param>
        /// <param name="name">for name</param>
        /// <returns>null or  <see cref="StoryInfo"/> for specified name</returns>
        public static StoryInfo Find(List<StoryInfo> infoList, string name)
        {
            // Returns the first entry whose name matches exactly, or null if none does.
            return infoList.Find(e => e.Name == name);
        }
        #endregion

        #region IComparable<StoryInfo> Members

        /// <summary>
        /// Compares the current instance with another <see cref="StoryInfo"/>
        /// and returns an <see cref="int"/> that indicates whether
        /// the current instance vaules precedes, follows, or occurs in the same position in
        /// the sort order as the other <see cref="StoryInfo"/>.
        /// </summary>
        /// <param name="other">A <see cref="StoryInfo"/> object to compare to this instance. </param>
        /// <returns>
        /// A signed number indicating the relative values of this instance and value.
        /// Less than zero<br/> This instance precedes obj in the sort order. <br/>
        /// Zero This instance occurs in the same position in the sort order as <paramref name="other"/> .<br/>
        /// Greater than zero This instance follows obj in the sort order.
        /// </returns>
        public int CompareTo(StoryInfo other)
        {
            // The arguments are compared in reverse, so sorting orders names descending. A null
            // other throws.
            return other.Name.CompareTo(Name);
        }

        #endregion
    }
}
