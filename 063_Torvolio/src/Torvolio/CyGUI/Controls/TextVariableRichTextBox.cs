using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyGUI.Controls
{
    /// <summary>
    /// RichTextBox that recolors every occurrence of a DrawUtil.GlobalTextVariables key, one line
    /// at a time.
    /// </summary>
    public class TextVariableRichTextBox : System.Windows.Forms.RichTextBox
    {
        //---------------------------------------------
        //
        //  Members
        //
        SyntaxSettings              synSetting = new SyntaxSettings();

        /// <summary>
        /// Static, so it is shared by every instance: while one box is recoloring, paint messages
        /// to all boxes are dropped.
        /// </summary>
        private static bool         can_highlight = true;
        private string              cur_line = "";
        private int                 s_pos;
        /// <summary>
        /// s_start is the offset of the current line in Text, s_len its length and s_pos its end.
        /// </summary>
        private int                 s_len;
        private int                 s_start;
        private bool					setup_mode		= false;


        //---------------------------------------------
        //
        //  Syntax Settings
        //
        public SyntaxSettings Settings
        {
            get { return synSetting; }
        }


        //---------------------------------------------
        //
        //  WndProc
        //
        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            // Filter out the WM_PAINT message
            // taken from MSDN
            const int WM_PAINT = 0xF;

            // While can_highlight is false, the selection jumps made during recoloring are not
            // painted.
            if ( m.Msg == WM_PAINT )
            {
                if ( can_highlight )    // use the can_highlight flag to determine whether syntax highlighting should occur at the time of the paint
                    base.WndProc(ref m);
                else
                    m.Result = System.IntPtr.Zero;  // return zero to tell the OS that we processed the messages, we simply didn't allow it to pass through
            }
            else
                base.WndProc(ref m);
        }


        //---------------------------------------------
        //
        // OnTextChanged
        //
        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);

            if ( setup_mode )
                return;

            // get the location/length of the line most recently modified
            int pos = SelectionStart;
            can_highlight = false;
            s_start = pos;
            // Walks back to the character after the previous '\n'. For "ab\ncd" with the caret at
            // 4, s_start becomes 3.
            while ( s_start > 0 && this.Text[s_start - 1] != '\n' )
                s_start--;
            s_pos = pos;
            // Walks forward to the next '\n' or the end. In the same example s_pos is 5, s_len is
            // 2 and cur_line is "cd".
            while ( s_pos < this.Text.Length && this.Text[s_pos] != '\n' )
                s_pos++;
            s_len = s_pos - s_start;
            cur_line = this.Text.Substring( s_start, s_len );

            // recolor the line that has been modified to its appropriate colors
            updateSyntax();

            // once we are finished modifying text in this event handler re-enable the painting logic
            can_highlight = true;
        }

        /// <summary>
        /// These members hide rather than override the base ones. A call made through a RichTextBox
        /// reference skips the setup_mode guard and the full recolor.
        /// </summary>
        public new string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                // Suppresses the single-line pass in OnTextChanged, because the full pass below
                // covers every line.
                setup_mode = true;
                base.Text = value;
                doInitialSyntaxHighlight();
                setup_mode = false;
            }
        }

        public new string[] Lines
        {
            get
            {
                return base.Lines;
            }
            set
            {
                setup_mode = true;
                base.Lines = value;
                doInitialSyntaxHighlight();
                setup_mode = false;
            }
        }

        public new void LoadFile(string path)
        {
            setup_mode = true;
            base.LoadFile(path);
            doInitialSyntaxHighlight();
            setup_mode = false;
        }

        public new void LoadFile(string path, System.Windows.Forms.RichTextBoxStreamType fileType)
        {
            setup_mode = true;
            base.LoadFile(path, fileType);
            doInitialSyntaxHighlight();
            setup_mode = false;
        }

        public new void LoadFile(System.IO.Stream data, System.Windows.Forms.RichTextBoxStreamType fileType)
        {
            setup_mode = true;
            base.LoadFile(data, fileType);
            doInitialSyntaxHighlight();
            setup_mode = false;
        }

        public new void Paste()
        {
            setup_mode = true;
            base.Paste();
            doInitialSyntaxHighlight();
            setup_mode = false;
        }

        public new void Paste(System.Windows.Forms.DataFormats.Format clipFormat)
        {
            setup_mode = true;
            base.Paste(clipFormat);
            doInitialSyntaxHighlight();
            setup_mode = false;
        }

        public new void Undo()
        {
            setup_mode = true;
            base.Undo();
            doInitialSyntaxHighlight();
            setup_mode = false;
        }

        public new void Redo()
        {
            setup_mode = true;
            base.Redo();
            doInitialSyntaxHighlight();
            setup_mode = false;
        }

        public void UpdateSyntaxHighlighting()
        {
            this.doInitialSyntaxHighlight();
        }

        private void doInitialSyntaxHighlight()
        {
            can_highlight = false;

            int i = 0;
            // Lines is rebuilt from the text on each access, so it is read once per iteration
            // here.
            for ( int j = 0 ; j < this.Lines.Length ; j++ )
            {
                cur_line = this.Lines[j];
                s_start = i;
                s_pos = s_start + cur_line.Length;
                s_len = cur_line.Length;

                // this function will syntax highlight the location/length defined in the member fields above, s_start and s_len
                updateSyntax();

                // Adds one for the '\n' separator, matching the scan in OnTextChanged. Lines "ab"
                // and "cd" start at offsets 0 and 3.
                i += cur_line.Length + 1;
            }

            // once we're finished allow painting logic to take over
            can_highlight = true;
        }

        /// <summary>
        /// Resets the current line to black, colors the matches, then puts the caret back.
        /// </summary>
        private void updateSyntax()
        {
            // save off where the text cursor was so we can move it back after highlighting
            int t = this.SelectionStart;

            // turn-off highlighting
            this.SelectionStart = s_start;
            this.SelectionLength = s_len;
            this.SelectionColor = Color.Black;

            colorSpecific( Settings.KeywordColor );

            // move the cursor back to its initial position
            this.SelectionStart = t;
            // Any previous selection is collapsed to the caret, and new typing there starts in
            // black.
            this.SelectionLength = 0;
            this.SelectionColor = Color.Black;
        }

        // this function will set the color of the global text variables found in the current line
        private void colorSpecific( Color col )
        {
            // ignore text changed events while the selection is being colored
            setup_mode = true;
            int ind;

            // Each key is searched independently. Where keys overlap, the one enumerated last
            // keeps its color.
            foreach ( TextVariable keyword in DrawUtil.GlobalTextVariables )
            {
                // we're looping using indexOf (a string function) to find matches with a particular input word
                // each time we find a match we color it then move to the end of the match and continue searching
                ind = cur_line.IndexOf( keyword.Key );
                int pos = 0;

                // indexOf will return -1 if it finds no matches
                while ( ind >= 0 )
                {
                    // adjust to the total index of the match (we got the postion of the match within the substring we passed to indexOf - not within the entire text of the box)
                    int full_pos = s_start + ind;
                    // The colored range is the key itself, with offsets taken within cur_line and
                    // shifted by s_start.
                    int full_len = keyword.Key.Length;  // the length of the highlighting will be the length of the matched word

                    // move the cursor to the intended location)
                    this.SelectionStart = full_pos;
                    this.SelectionLength = full_len;

                    // color it up
                    this.SelectionColor = col;

                    // continue the search where we left off
                    pos = ind + keyword.Key.Length;  // we use pos so indexOf starts at a new location (otherwise searching will never end) - we give it the end of the last match we found
                    // The search resumes after the end of each match, so matches never overlap:
                    // key "aa" in "aaa" matches only at 0.
                    ind = cur_line.IndexOf( keyword.Key, pos );
                }
            }

            setup_mode = false;
        }
    }


	/// <summary>
	/// Pairs one color with a list of keys.
	/// </summary>
	public class SyntaxList
	{
		public Color		color;
		public List< string >	keyList	= new List< string >();
	}


	/// <summary>
	///     Color and keyword settings used for syntax highlighting.
	/// </summary>
	public class SyntaxSettings
	{
		//---------------------------------------------
		//
		//  Members
		//
		private SyntaxList		keywords		= new SyntaxList();
		//
		//  Settings
		//
		public	List< string >	Keywords		{ get { return keywords.keyList; } }
		/// <summary>
		/// The color applied to every matched text-variable key.
		/// </summary>
		public	Color			KeywordColor	{ get { return keywords.color; } set { keywords.color = value; } }
		
	}// SyntaxSettings
}// namespace Torvolio.CyGUI.Controls
