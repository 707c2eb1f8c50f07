namespace Torvolio.PrilaZo.IO
{
    using System.Collections;
    using System.Collections.Generic;

    /// <summary>
    /// The registers of all file types (<see cref="IOManager.IORegistry"/>). A built-in type is
    /// kept under the number of its <see cref="CyFileType"/>; a type added by <see cref="Add"/>
    /// gets the next free number above the numbers of <see cref="CyFileType"/>, its custom file type ID.
    /// </summary>
    public class IORegisterCollection : IEnumerable<IORegister>
    {
        /// <summary>
        /// Gets the register of a built-in file type; it is made (without loaders) when missing,
        /// named by the resources "strFile", "strDetailsFormat" and "strUnknown" with the type name.
        /// </summary>
        public IORegister this[CyFileType fileType]
        {
            get
            {
                IORegister register;
                if (!this.registers.TryGetValue((int)fileType, out register))
                {
                    string name = TypeName(fileType);
                    register = new IORegister(ResourceHelper.GetString("strFile" + name) ?? name);
                    register.FileDetailsFormat = ResourceHelper.GetString("strDetailsFormat" + name) ?? string.Empty;
                    register.UnknownFormat = ResourceHelper.GetString("strUnknown" + name) ?? string.Empty;
                    this.registers.Add((int)fileType, register);
                    this.order.Add((int)fileType);
                }

                return register;
            }
        }

        /// <summary>The first declared name of a file type (ToString may answer one of its later aliases).</summary>
        internal static string TypeName(CyFileType fileType)
        {
            foreach (System.Reflection.FieldInfo field in typeof(CyFileType).GetFields(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Static))
            {
                if ((CyFileType)field.GetValue(null) == fileType)
                {
                    return field.Name;
                }
            }

            return fileType.ToString();
        }

        /// <summary>Gets the register with the file type ID passed, or null.</summary>
        public IORegister this[int fileTypeID]
        {
            get
            {
                IORegister register;
                return this.registers.TryGetValue(fileTypeID, out register) ? register : null;
            }
        }

        public int Count
        {
            get { return this.registers.Count; }
        }

        /// <summary>Adds a register of a new file type and returns its custom file type ID.</summary>
        public int Add(IORegister register)
        {
            if (register == null)
            {
                throw new BaseArgumentNullException("register");
            }

            int id = this.nextCustomID++;
            this.registers.Add(id, register);
            this.order.Add(id);
            return id;
        }

        /// <summary>Returns the file type ID of the register, or -1.</summary>
        public int IndexOf(IORegister register)
        {
            foreach (KeyValuePair<int, IORegister> pair in this.registers)
            {
                if (ReferenceEquals(pair.Value, register))
                {
                    return pair.Key;
                }
            }

            return -1;
        }

        /// <summary>Gets the file type IDs in the order the registers came in.</summary>
        public IList<int> FileTypeIDs
        {
            get { return this.order.AsReadOnly(); }
        }

        public IEnumerator<IORegister> GetEnumerator()
        {
            foreach (int id in this.order)
            {
                yield return this.registers[id];
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        private readonly Dictionary<int, IORegister> registers = new Dictionary<int, IORegister>();
        private readonly List<int> order = new List<int>();
        private int nextCustomID = System.Linq.Enumerable.Max((int[])System.Enum.GetValues(typeof(CyFileType))) + 1;
    }
}
