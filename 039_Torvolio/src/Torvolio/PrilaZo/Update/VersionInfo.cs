#region Using Directives

using System;

#endregion

namespace Torvolio.PrilaZo.Update
{
    public class VersionInfo : ICloneable, ICopyable<VersionInfo>
    {
        #region Constants

        private static readonly char ParsingCharacter = '.';

        #endregion

        #region Construct/initialize/dispose

        /// <summary>
        /// Initializes a new instance of the <see cref="VersionInfo"/> class.
        /// </summary>
        /// <param name="versionString">The version string.</param>
        public VersionInfo(String versionString)
        {
            this.Parse(versionString);
        }

        public VersionInfo(VersionInfo source)
        {
            source.CopyFieldsTo(this);
        }

        #endregion

        #region Interface Implementations

        #region ICloneable

        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>
        /// A new object that is a copy of this instance.
        /// </returns>
        public object Clone()
        {
            return new VersionInfo(this);
        }

        #endregion

        #region ICopyable

        /// <summary>
        /// Copies all internal representatives of the current instance to the specified destination.
        /// </summary>
        /// <param name="destination">The destination.</param>
        public virtual void CopyValuesTo(VersionInfo destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            if (object.ReferenceEquals(destination, this))
            {
                return;
            }

            destination.CopyValuesFrom(this); 
        }

        /// <summary>
        /// Copies all internal representatives of the specified source to the current instance.
        /// </summary>
        /// <param name="source">The source.</param>
        public virtual void CopyValuesFrom(VersionInfo source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            if (object.ReferenceEquals(source, this))
            {
                return;
            }

            source.CopyFieldsTo(this);
        }

        #endregion

        #endregion

        #region Properties

        public int VersionHigh
        {
            get { return (this.mHigh); }
        }
        public int VersionLow
        {
            get { return (this.mLow); }
        }
        public int ReleaseID
        {
            get { return (this.mRelID); }
        }
        public int BuildID
        {
            get { return (this.mBuildID); }
        }

        #endregion

        #region Methods

        #region Utility-members

        /// <summary>
        /// Parses the specified version string.
        /// </summary>
        /// <param name="versionString">The version string.</param>
        public void Parse(string versionString)
        {
            if (string.IsNullOrEmpty(versionString))
            {
                // No version-string! Hard stop!
                throw new BaseInvalidOperationException("Invalid version string.");
            }

            // Split version-number into major- and minor-parts.
            String[] versionNumbers = versionString.Split(VersionInfo.ParsingCharacter);

            if (versionNumbers.Length >= 1)
            {
                this.mHigh = Convert.ToInt32(versionNumbers[0]);
            }
            else this.mHigh = 0;

            if (versionNumbers.Length >= 2)
            {
                this.mLow = Convert.ToInt32(versionNumbers[1]);
            }
            else this.mLow = 0;

            if (versionNumbers.Length >= 3)
            {
                this.mRelID = Convert.ToInt32(versionNumbers[2]);
            }
            else this.mRelID = 0;

            if (versionNumbers.Length >= 4)
            {
                this.mBuildID = Convert.ToInt32(versionNumbers[3]);
            }
            else this.mBuildID = 0;
        }

        public Version GetVersion()
        {
            return (new Version(this.mHigh, this.mLow, this.mRelID, this.mBuildID));
        }

        private void CopyFieldsTo(VersionInfo destination)
        {
            destination.mHigh = this.mHigh;
            destination.mLow = this.mLow;
            destination.mRelID = this.mRelID;
            destination.mBuildID = this.mBuildID;
        }

        #endregion

        #region Operators

        /// <summary>
        /// Implements the operator ==.
        /// </summary>
        /// <param name="info1">The info1.</param>
        /// <param name="info2">The info2.</param>
        /// <returns>The result of the operation.</returns>
        public static bool operator ==(VersionInfo info1, VersionInfo info2)
        {
            if (object.ReferenceEquals(info1, info2))
            {
                return (true);
            }

            if ( ((object) info1 == null) || 
                ((object) info2 == null))
            {
                return (false);
            }
            
            return (info1.Equals(info2));
        }

        /// <summary>
        /// Implements the operator !=.
        /// </summary>
        /// <param name="info1">The info1.</param>
        /// <param name="info2">The info2.</param>
        /// <returns>The result of the operation.</returns>
        public static bool operator !=(VersionInfo info1, VersionInfo info2)
        {
            return (!(info1 == info2));
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Determines whether the specified Object is equal to the current VersionInfo.
        /// </summary>
        /// <param name="obj">The Object to compare with the current VersionInfo.</param>
        /// <returns>
        /// True if the specified Object is equal to the current VersionInfo; otherwise, false.
        /// </returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return (false);
            }

            VersionInfo info = obj as VersionInfo;

            if (info == null)
            {
                return (false);
            }

            return ((info.mHigh == this.mHigh) &&
                (info.mLow == this.mLow) &&
                (info.mRelID == this.mRelID) &&
                (info.mBuildID == this.mBuildID));
        }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns>
        /// A hash code for the current <see cref="T:System.Object"></see>.
        /// </returns>
        public override int GetHashCode()
        {
            return (this.mHigh.GetHashCode() ^
                this.mLow.GetHashCode() ^
                this.mRelID.GetHashCode() ^
                this.mBuildID.GetHashCode());
        }

        public override string ToString()
        {
            return (string.Format(@"{0}{4}{1}{4}{2}{4}{3}",
                this.mHigh, this.mLow, this.mRelID, this.mBuildID, ParsingCharacter));
        }

        #endregion

        #endregion

        #region Members

        /// <summary>
        /// Highest part of the version-number.
        /// </summary>
        private int mHigh;
        /// <summary>
        /// Lowest part of the version-number.
        /// </summary>
        private int mLow;
        /// <summary>
        /// Release ID
        /// </summary>
        private int mRelID;
        /// <summary>
        /// Build ID
        /// </summary>
        private int mBuildID;

        #endregion
    }


}
