namespace DortaRo 
{
    #region event args

    /// <summary>
    /// arguments for DortaRo events
    /// </summary>
    public class DortaRoEventArgs
    {
        /// <summary>
        /// Says which edit this event stands for.
        /// </summary>
        public DortaRoEventDescription description;        
        public object sender;
        /// <summary>
        /// Payload; its type depends on description.
        /// </summary>
        public object data;

        public DortaRoEventArgs(DortaRoEventDescription description, object sender, object data)
        {
            this.description = description;
            this.sender = sender;
            this.data = data;
        }
    }
    #endregion

    #region processor class
    /// <summary>
    /// Propagates events for editing NC elements
    /// </summary>
    public class DortaRo
    {
        #region delegates
        /// <summary>
        /// Handler for editing NC elements
        /// </summary>
        /// <param name="args">event arguments</param>
        public delegate void OnEditNcElements(DortaRoEventArgs args);
        #endregion

        #region events
        /// <summary>
        /// Event handler for propagating events
        /// </summary>
        public static event OnEditNcElements onEditNcElements;
        #endregion

        #region Ctor
        /// <summary>
        /// Empty static constructor; Initialize can be called just to force the class to load.
        /// </summary>
        static DortaRo()
        {
        }

        public static void Initialize()
        {
        }
        #endregion

        #region Methods
        #region Event handlers
        
        /// <summary>
        /// Raises onEditNcElements to all subscribers. With no subscribers nothing happens; a
        /// throwing handler propagates to the caller.
        /// </summary>
        internal static void RaiseEditNcElements(DortaRoEventArgs a)
        {
            // The event is read twice, so a handler removed between the check and the call on
            // another thread could leave a null invoke.
            if (onEditNcElements != null) { onEditNcElements(a); };
        }
        #endregion

        #endregion
    }
    #endregion
}
