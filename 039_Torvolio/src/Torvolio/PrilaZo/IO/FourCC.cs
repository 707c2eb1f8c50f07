namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.IO;
    using System.Text;

    /// <summary>
    /// A four character code that identifies a chunk of a chunked file. The code is held as
    /// one 32 bit value whose lowest byte is the first character, so that it is written to
    /// and read from a file as the four characters in their order.
    /// </summary>
    [Serializable]
    public class FourCC
    {
        /// <summary>Creates an empty code (value 0).</summary>
        public FourCC()
        {
        }

        /// <summary>Creates a code from its 32 bit value.</summary>
        public FourCC(uint codeValue)
        {
            this.codeValue = codeValue;
        }

        /// <summary>Creates a code from a string of four characters.</summary>
        public FourCC(string code)
        {
            if ((code == null) || (code.Length != 4))
            {
                throw new BaseArgumentException("FourCC(): code must have four characters!", "code");
            }

            this.codeValue = (uint)(byte)code[0] | ((uint)(byte)code[1] << 8) | ((uint)(byte)code[2] << 16) | ((uint)(byte)code[3] << 24);
        }

        /// <summary>Gets or sets the 32 bit value of the code.</summary>
        public uint CodeValue
        {
            get { return this.codeValue; }
            set { this.codeValue = value; }
        }

        /// <summary>Reads the code from the four next bytes of the reader.</summary>
        public void Read(BinaryReader br)
        {
            this.codeValue = br.ReadUInt32();
        }

        /// <summary>Writes the code as four bytes.</summary>
        public void Write(BinaryWriter bw)
        {
            bw.Write(this.codeValue);
        }

        /// <summary>Returns the four characters of the code.</summary>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder(4);

            for (int i = 0; i < 4; i++)
            {
                sb.Append((char)((this.codeValue >> (8 * i)) & 0xff));
            }

            return sb.ToString();
        }

        public override bool Equals(object obj)
        {
            FourCC other = obj as FourCC;
            return (other != null) && (other.codeValue == this.codeValue);
        }

        public override int GetHashCode()
        {
            return this.codeValue.GetHashCode();
        }

        public static bool operator ==(FourCC a, FourCC b)
        {
            if (ReferenceEquals(a, b))
            {
                return true;
            }

            if (ReferenceEquals(a, null) || ReferenceEquals(b, null))
            {
                return false;
            }

            return a.codeValue == b.codeValue;
        }

        public static bool operator !=(FourCC a, FourCC b)
        {
            return !(a == b);
        }

        private uint codeValue;
    }
}
