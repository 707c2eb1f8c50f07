using System.Collections.Generic;
using System;
using System.Drawing;
using System.Runtime.Serialization;


namespace Torvolio.PlugIns.HtmlHelp { 
    /// <summary>
    /// Eintrag der HTML-Hilfe mit Kennung, Link, Namen, Bild und Anzeigezustand,
    /// der in einer Liste angehakt werden kann.
    /// </summary>
    [Serializable]
        public class CheckableHtmlHelpEntry : ICloneable, ISerializable
        {

            #region private vars ---------------------------------------------------
            /// <summary>
            /// Id is the only field that Equals and GetHashCode compare besides the checked state,
            /// so it must be non-null for both to work.
            /// </summary>
            private readonly string _id;

            private readonly string _link;

            private readonly string _buttonId;

            private bool _checkedState;

            private string _name;
            
            private readonly Image _image;
            #endregion

            #region public properties: ---------------------------------------------
            /// <summary>
            /// Liefert die Kennung der Schaltfläche, die diesen Eintrag anfordert.
            /// </summary>
            public string ButtonId => _buttonId;
            #endregion

            #region private properties: --------------------------------------------
            private readonly List<CheckableHtmlHelpEntry> _subEntries = 
                new List<CheckableHtmlHelpEntry>();
            #endregion

            #region constructor/destructor: ----------------------------------------
            /// <summary>
            /// Here checkedState carries the entry's "Hideable" flag: a checked entry is one whose
            /// hint the user may hide.
            /// </summary>
            public CheckableHtmlHelpEntry(
                string id, string link, string name, Image image, bool checkedState, string buttonId)
            {
                // ButtonId is what help requests are matched against in HtmlHelp.GetEntryById; Id
                // is the message key.
                _buttonId = buttonId;
            
                _id = id;
                _link = link;
                _checkedState = checkedState;
                _name = name;
                _image = image;
            }

            /// <summary>
            /// Konstruktor der Klasse CheckableHtmlHelpEntry.
            /// </summary>
            /// <remarks>
            /// Copy Constructor.
            /// </remarks>
            public CheckableHtmlHelpEntry(CheckableHtmlHelpEntry source)
            {
                // The copy takes over _buttonId and the sub-entries of the source.
                _buttonId = source._buttonId;
                _subEntries.AddRange(source._subEntries);
                _id = source._id;
                _link = source._link;
                _checkedState = source._checkedState;
                _name = source._name;
                _image = source._image;
            }

            /// <summary>
            /// </summary>
            /// <remarks>
            /// The constructor is called while unserializing.
            /// </remarks>
            protected CheckableHtmlHelpEntry(SerializationInfo info, StreamingContext context)
            {
                // Only id, link and checked state are restored; name, image, button id and
                // sub-entries stay at their defaults. The keys must match those written in
                // GetObjectData.
                _id = info.GetString("Type");
                _link = info.GetString("LocalizedTypeName");
                _checkedState = info.GetBoolean("CheckedState");
            }
            #endregion

            #region public methods: ------------------------------------------------
            /// <summary>
            /// Dupliziert das aktuelle Item.
            /// </summary>
            /// <returns>
            /// Ein neues Duplikat dieses Eintrags, als ein Objekt.
            /// </returns>
            /// <remarks>
            /// Die zurückgegebene Instanz muss auf den entsprechenden Typ umgestellt werden.
            /// </remarks>
            public object Clone()
            {
                return new CheckableHtmlHelpEntry(this);
            }

            /// <summary>
            /// Implements the <see cref="System.Runtime.Serialization.ISerializable.GetObjectData"/>
            /// interface to output all data that should be serialized.
            /// </summary>
            public virtual void GetObjectData(
                SerializationInfo info, StreamingContext context)
            {
                // The key names "Type" and "LocalizedTypeName" must stay in step with the
                // deserialising constructor.
                info.AddValue("Type", this._id);
                info.AddValue("LocalizedTypeName", this._link);
                info.AddValue("CheckedState", this._checkedState);
            }
            #endregion
            
            #region public properties: ---------------------------------------------
            /// <summary>
            /// Liefert die Kennung des Eintrags.
            /// </summary>
            public string Id => _id;

            public string Link => _link;

            /// <summary>
            /// Liefert oder legt fest, ob der Eintrag angehakt ist.
            /// </summary>
            public bool Checked {
                    get => _checkedState;
                    set => _checkedState = value;
            }

            public string Name {
                get => _name;
                set => _name = value;
            }
            #endregion

            #region internal properties: -------------------------------------------
            /// <summary>
            /// Liefert die Untereinträge zurück.
            /// </summary>
            internal List<CheckableHtmlHelpEntry> SubEntries => _subEntries;

            /// <summary>
            /// Liefert das zu verwendende Bild des Eintrags.
            /// </summary>
            internal Image Image => _image;
            #endregion
            
            #region operator methods: ----------------------------------------------
            /// <summary>
            /// Ruft einen Wert ab, der angibt, ob zwei instanzen der Typen gleich sind.
            /// </summary>
            public static bool operator ==(CheckableHtmlHelpEntry type1, 
                CheckableHtmlHelpEntry type2)
            {
                // This covers both sides being null, or both being the same instance, before
                // Equals is called.
                if (ReferenceEquals(type1, type2))
                {
                    return true;
                }
                if (ReferenceEquals(type1, null) || ReferenceEquals(type2, null))
                {
                    return false;
                }
                return type1.Equals(type2);
            }
            
            /// <summary>
            /// Ruft einen Wert ab, der angibt, ob zwei Instanzen des Typen nicht gleich sind.
            /// </summary>
            public static bool operator !=(CheckableHtmlHelpEntry type1, 
                CheckableHtmlHelpEntry type2)
            {
                // Defined through == so that the two operators can never disagree.
                return !(type1 == type2);
            }
            #endregion
        
            #region overwritten methods: -------------------------------------------
            /// <summary>
            /// Bestimmt, ob das angegebene Objekt gleich ist, wie die aktuelle Objekt.
            /// </summary>
            /// <param name="obj">
            /// Das Objekt, das mit der aktuellen Objekt verglichen werden soll.
            /// </param>
            /// <returns>
            /// True, wenn das angegebene Objekt gleich dem aktuellen Objekt ist; 
            /// andernfalls False.
            /// </returns>
            public override bool Equals(object obj)
            {
                // check first if object is empty
                if (obj == null) 
                    return false;
                
                // The cast to the entry type makes the null test below use the overloaded ==
                // operator, which treats null correctly.
                CheckableHtmlHelpEntry o = obj as CheckableHtmlHelpEntry;
                if ((CheckableHtmlHelpEntry)o != null)
                {
                    // Equality uses only Id and checked state, so two entries with the same Id but
                    // different links or names compare equal.
                    if (o._id.Equals(this._id) && o._checkedState == this._checkedState)
                    {
                        return true;	
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }

            /// <summary>
            /// Liefert den Hashcode des Eintrags zurück.
            /// </summary>
            /// <returns>
            /// Eine hashcode für das aktuelle Objekt.
            /// </returns>
            public override int GetHashCode()
            {
                // Uses the same two fields as Equals, so entries that are equal have equal hash
                // codes. It throws if Id is null.
                return this._id.GetHashCode() ^ this._checkedState.GetHashCode();
            }

            /// <summary>
            /// Gibt den Namen des Eintrags zurück.
            /// </summary>
            public override string ToString()
            {
                return _name;
            }
            #endregion
        }
    }
