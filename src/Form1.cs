/*
 * Implements a custom-drawn, single-file text editor window for .mcfunction files, with a
 * line-number gutter, a text selection, a blinking caret, error marking and a command suggestion
 * box. Keys reach the form through an embedded textbox: KeyDown handles navigation, editing and
 * shortcuts and suppresses those keys, while any other typed or pasted text arrives through
 * TextChanged and is moved into the file. All edits go through the File object, and the caret, the
 * selection anchor and the scroll index are fields shared by the handlers. Each handler mutates
 * that state, invalidates the affected area and usually calls UpdateSuggestions, and OnPaint
 * redraws everything from the current state.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace MAP
{
    public class Form1 : Form
    {
        /// <summary>
        /// Windows message ids for vertical and horizontal wheel input, intercepted in WndProc;
        /// WHEEL_DELTA is the delta reported for one wheel notch.
        /// </summary>
        private const int WM_MOUSEWHEEL = 0x020A;
        private const int WM_MOUSEHWHEEL = 0x020E;
        private const int WHEEL_DELTA = 120;

        /// <summary>
        /// Line storage for the open document; it is replaced when another file is dropped onto the
        /// form.
        /// </summary>
        private File file;
        /// <summary>
        /// Receives keystrokes and pasted text; TextChanged empties it after each insertion so it
        /// never accumulates content.
        /// </summary>
        private SpecialTextbox textbox_input;
        /// <summary>
        /// True between MouseDown and MouseUp, so MouseMove extends the selection only while a
        /// button is held.
        /// </summary>
        private bool mouseDragging;
        /// <summary>
        /// Screen coordinates at MouseDown; MouseUp compares against it to tell a click from a
        /// drag.
        /// </summary>
        private Point mouseDownMousePosition;
        /// <summary>
        /// Index of the file line drawn in the first row; every conversion between pixel rows and
        /// line indices adds or subtracts it.
        /// </summary>
        private int topmostVisibelLineIndex;
        /// <summary>
        /// suggestionSelectionIndex indexes suggestions, while suggestionBoxTopIndex is the first
        /// entry shown in the box; UpdateSuggestionBoxTopIndex keeps the first inside the visible
        /// window.
        /// </summary>
        private int suggestionSelectionIndex;
        private int suggestionBoxTopIndex;
        /// <summary>
        /// Set only by Ctrl+Space and cleared only by Escape; the box is drawn and hit-tested only
        /// when this is true and suggestions is not empty.
        /// </summary>
        private bool suggestionsVisible;
        /// <summary>
        /// Box area recorded at the last update, so that area can be invalidated again after the
        /// box moves or shrinks.
        /// </summary>
        private Rectangle oldSuggestionsBoxRect;
        /// <summary>
        /// caretLine/caretChar is the caret, and caretSelectionStartLine/Char is the selection
        /// anchor; the two are equal when nothing is selected.
        /// </summary>
        private int caretLine;
        private int caretChar;
        /// <summary>
        /// Preferred column. After a handled key, caretChar becomes this value clamped to the line
        /// length, so a caret at column 10 that moves up to a 4-char line lands at 4 and returns to
        /// 10 on a longer line below.
        /// </summary>
        private int caretChangedChar;
        private int caretSelectionStartLine;
        private int caretSelectionStartChar;
        /// <summary>
        /// Caret-line area painted last time, so KeyDown can also repaint the line the caret just
        /// left.
        /// </summary>
        private Rectangle oldLineWithCaretRect;
        private IContainer components;

        /// <summary>
        /// Caret, selection and caret-line rectangles are shifted down by this many pixels, while
        /// the text itself is drawn at row * charHeight.
        /// </summary>
        private readonly int textTopOffset = 1;
        /// <summary>
        /// The selection highlight starts this many pixels right of its column's left edge.
        /// </summary>
        private readonly int selectionLeftOffset = 3;
        /// <summary>
        /// Maximum number of suggestion rows shown at once; longer lists scroll inside the box.
        /// </summary>
        private readonly int suggestionBoxSize = 10;
        private int suggestionBoxBorder = 2;
        /// <summary>
        /// Starts as an empty array rather than null, so the Length checks in painting and
        /// hit-testing need no null check.
        /// </summary>
        private string[] suggestions = new string[0];
        /// <summary>
        /// Lines starting with this prefix get no suggestions and no validation, and they are drawn
        /// in the comment color.
        /// </summary>
        public readonly string commentPrefix = "#";
        public readonly int tabSize = 4;
        /// <summary>
        /// Fixed pixel width of one column; all column-to-pixel math assumes every character is
        /// this wide.
        /// </summary>
        private readonly int charWidth = 8;
        /// <summary>
        /// The static font is initialized before any instance field, so its height is available
        /// here.
        /// </summary>
        private readonly int charHeight = font.Height;
        private bool caretVisible = true;
        private readonly int caretBlinkSpeed = 500;

        /// <summary>
        /// Shared by every Form1 instance and used for all text drawing.
        /// </summary>
        private static readonly Font font = new Font("Consolas", 10f);

        /// <summary>
        /// Inner box placed under the caret and shifted left to the start of the word being typed.
        /// For "say hi" with the caret at 6, LastIndexOf(' ', 5) is 3, so the box moves (6 - 1 - 3)
        /// * 8 = 16 px left of the caret, near column 4 where "hi" begins. The width is the longest
        /// suggestion plus two columns, and the height holds at most suggestionBoxSize rows.
        /// </summary>
        private Rectangle suggestionsInnerBoxRect
        {
            get
            {
                string line = file.GetLine(caretLine);
                int left = caretRect.Left - 3 - (caretChar - 1 - line.LastIndexOf(' ', Math.Min(caretChar, line.Length - 1))) * charWidth;
                int top = caretRect.Bottom;
                int height = Math.Min(suggestionBoxSize, suggestions.Length) * charHeight;
                // An empty list gives width 0 here because Enumerable.Max throws on an empty
                // sequence.
                int width = suggestions.Length != 0 ? (suggestions.Max(suggestion => suggestion.Length) + 2) * charWidth : 0;
                return new Rectangle(left + suggestionBoxBorder, top + suggestionBoxBorder, width, height);
            }
        }

        /// <summary>
        /// The outer rectangle adds suggestionBoxBorder on every side of the inner one; painting
        /// fills it first, so the uncovered margin shows as the border.
        /// </summary>
        private Rectangle suggestionsBoxRect
        {
            get
            {
                Rectangle inner = suggestionsInnerBoxRect;
                return new Rectangle(inner.X - suggestionBoxBorder, inner.Y - suggestionBoxBorder, inner.Width + 2 * suggestionBoxBorder, inner.Height + 2 * suggestionBoxBorder);
            }
        }

        /// <summary>
        /// Five columns of gutter (40 px): line numbers are padded to four characters, plus one
        /// spare column.
        /// </summary>
        private int lineNumberWidth
        {
            get { return 5 * charWidth; }
        }

        /// <summary>
        /// One text row at the caret line across the full form width, used to repaint that line
        /// after small edits.
        /// </summary>
        private Rectangle lineWithCaretRect
        {
            get
            {
                int top = textTopOffset + (caretLine - topmostVisibelLineIndex) * charHeight;
                return new Rectangle(0, top, Width, charHeight + 3);
            }
        }

        /// <summary>
        /// From the caret line to the bottom of the form, for edits that shift every following line
        /// (join, split, duplicate).
        /// </summary>
        private Rectangle lineWithCaretAndBelowRect
        {
            get
            {
                int top = textTopOffset + (caretLine - topmostVisibelLineIndex) * charHeight;
                return new Rectangle(0, top, Width, Height - top);
            }
        }

        /// <summary>
        /// A 2 px wide caret bar; with the caret at column 3, left = 40 + 2 + 3 * 8 = 66.
        /// </summary>
        private Rectangle caretRect
        {
            get
            {
                int left = lineNumberWidth + 2 + caretChar * charWidth;
                int top = textTopOffset + (caretLine - topmostVisibelLineIndex) * charHeight;
                return new Rectangle(left, top, 2, charHeight);
            }
        }

        /// <summary>
        /// Builds the controls, starts the caret timer, switches on double-buffered user painting
        /// and mouse handlers, and loads the file last.
        /// </summary>
        public Form1(string filePath)
        {
            InitializeComponent();
            InitializeSpecialTextbox();
            InitializeCaretBlinkTimer();
            Text = "M.A.P. (" + filePath + ")";
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
            AllowDrop = true;
            DragEnter += Event_DragEnter;
            DragDrop += Event_DragDrop;
            MouseDown += Event_MouseDown;
            MouseMove += Event_MouseMove;
            MouseUp += Event_MouseUp;
            file = new File(filePath);
        }

        /// <summary>
        /// With shortcuts enabled, keys that KeyDown leaves unhandled, such as a paste shortcut,
        /// act on the textbox, and TextChanged then moves the resulting text into the file.
        /// </summary>
        private void InitializeSpecialTextbox()
        {
            textbox_input = new SpecialTextbox();
            textbox_input.ShortcutsEnabled = true;
            textbox_input.TextChanged += TextChanged_textbox_input;
            textbox_input.KeyDown += KeyDown_textbox_input;
            textbox_input.ctrl_a_pressed += CtrlAPressed_textbox_input;
            Controls.Add(textbox_input);
        }

        /// <summary>
        /// Every 500 ms the caret visibility flips and only the caret rectangle is repainted.
        /// </summary>
        private void InitializeCaretBlinkTimer()
        {
            Timer blinkTimer = new Timer { Interval = caretBlinkSpeed };
            blinkTimer.Tick += (sender, e) =>
            {
                caretVisible = !caretVisible;
                Invalidate(caretRect);
            };
            blinkTimer.Enabled = true;
            blinkTimer.Start();
        }

        private void UpdateSuggestions()
        {
            string line = file.GetLine(caretLine);
            int nextSpace = line.IndexOf(' ', caretChar);
            string command = nextSpace == -1 ? line : line.Substring(0, nextSpace);
            suggestions = line.StartsWith(commentPrefix) ? new string[0] : CommandStructure.GetSuggestions(command, null);
            suggestionSelectionIndex = 0;
            suggestionBoxTopIndex = 0;
            Invalidate();
            oldSuggestionsBoxRect = suggestionsBoxRect;
        }

        /// <summary>
        /// Any selection is deleted first, so typed text replaces it; the caret then moves past the
        /// inserted text and the anchor collapses onto it.
        /// </summary>
        private void AddTextAtCaret(string text)
        {
            RemoveSelectedText();
            file.UpdateLine(caretLine, line => line.Insert(caretChar, text));
            caretChar += text.Length;
            caretChangedChar = caretChar;
            caretSelectionStartChar = caretChar;
            Invalidate(lineWithCaretRect);
            UpdateSuggestions();
        }

        /// <summary>
        /// Orders the two ends into start and end positions. With anchor (5,2) and caret (3,7),
        /// startLine is 3 and startChar is 7, taken from the caret; endLine is 5 and endChar is 2,
        /// taken from the anchor. It then joins the start line's prefix with the end line's suffix
        /// and leaves the caret and anchor at the start.
        /// </summary>
        private void RemoveSelectedText()
        {
            // An empty selection deletes nothing; callers such as AddTextAtCaret rely on this.
            if (caretLine == caretSelectionStartLine && caretChar == caretSelectionStartChar)
            {
                return;
            }

            int startLine = Math.Min(caretLine, caretSelectionStartLine);
            int endLine = Math.Max(caretLine, caretSelectionStartLine);
            int startChar = startLine == endLine ? Math.Min(caretChar, caretSelectionStartChar) : startLine == caretLine ? caretChar : caretSelectionStartChar;
            int endChar = startLine == endLine ? Math.Max(caretChar, caretSelectionStartChar) : endLine == caretLine ? caretChar : caretSelectionStartChar;

            // The lambda reads the end line, so it must run before the loop below removes that
            // line.
            file.UpdateLine(startLine, line => line.Substring(0, startChar) + file.GetLine(endLine).Substring(endChar));
            // Each removal shifts later lines up, so the same index startLine + 1 is removed
            // endLine - startLine times.
            for (int i = startLine + 1; i <= endLine; i++)
            {
                file.RemoveLine(startLine + 1);
            }

            caretLine = startLine;
            caretChar = startChar;
            caretSelectionStartLine = startLine;
            caretSelectionStartChar = startChar;
            caretChangedChar = startChar;
            Invalidate();
        }

        /// <summary>
        /// Keeps the selected entry inside the visible window. With 10 rows, top 0 and selection
        /// 12, the top becomes 3 and rows 3 to 12 are shown; moving back above the top makes the
        /// selection the top.
        /// </summary>
        private void UpdateSuggestionBoxTopIndex()
        {
            if (suggestionBoxTopIndex > suggestionSelectionIndex)
            {
                suggestionBoxTopIndex = suggestionSelectionIndex;
            }
            if (suggestionSelectionIndex >= suggestionBoxTopIndex + suggestionBoxSize)
            {
                suggestionBoxTopIndex = suggestionSelectionIndex - suggestionBoxSize + 1;
            }
        }

        /// <summary>
        /// Replaces the word around the caret, from just after the last space before it to the next
        /// space at or after it. For "gi x" with the caret at 2 and suggestion "give", wordStart is
        /// 0 and wordEnd is 2, giving "give x" with the caret at 4.
        /// </summary>
        private void CommitSuggestionToFile(string suggestion)
        {
            int wordStart = Math.Max(0, file.GetLine(caretLine).Substring(0, caretChar).LastIndexOf(' ') + 1);
            int wordEnd = file.GetLine(caretLine).IndexOf(' ', caretChar);
            if (wordEnd == -1)
            {
                wordEnd = file.GetLine(caretLine).Length;
            }
            file.UpdateLine(caretLine, line => line.Substring(0, wordStart) + suggestion + file.GetLine(caretLine).Substring(wordEnd));
            caretChar = wordStart + suggestion.Length;
            caretChangedChar = caretChar;
            caretSelectionStartChar = caretChar;
            UpdateSuggestions();
            // The caret line and both the previous and the current box areas are repainted, so no
            // stale box pixels remain when the list changes size.
            Invalidate(lineWithCaretRect);
            Invalidate(oldSuggestionsBoxRect);
            Invalidate(suggestionsBoxRect);
            oldSuggestionsBoxRect = suggestionsBoxRect;
        }

        /// <summary>
        /// Only file drops that allow copying are accepted; everything else shows the no-drop
        /// cursor.
        /// </summary>
        private void Event_DragEnter(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(DataFormats.FileDrop) && (e.AllowedEffect & DragDropEffects.Copy) != 0)
            {
                e.Effect = DragDropEffects.Copy;
                return;
            }
            e.Effect = DragDropEffects.None;
        }

        /// <summary>
        /// Accepts exactly one path ending in ".mcfunction". If the open file is modified and the
        /// user chooses to save but saving fails, the current file stays open. Choosing not to save
        /// discards the changes, and the view, caret and anchor then reset to the start of the new
        /// file.
        /// </summary>
        private void Event_DragDrop(object sender, DragEventArgs e)
        {
            string[] droppedFiles = (string[])e.Data.GetData(DataFormats.FileDrop, true);
            if (droppedFiles.Length == 1 && droppedFiles[0].EndsWith(".mcfunction"))
            {
                if (file.Modified && MessageBox.Show("Save the changes to the open file first?", "M.A.P. Info", MessageBoxButtons.YesNo) == DialogResult.Yes && !file.SaveToDisk())
                {
                    MessageBox.Show("File NOT saved", "M.A.P. Error");
                    return;
                }
                file = new File(droppedFiles[0]);
                topmostVisibelLineIndex = 0;
                caretLine = caretChar = caretChangedChar = caretSelectionStartLine = caretSelectionStartChar = 0;
                Text = "M.A.P. (" + droppedFiles[0] + ")";
                Invalidate();
                return;
            }
            MessageBox.Show("Something else than 1 .mcfunction file was dropped.", "M.A.P. Error");
        }

        /// <summary>
        /// Unless the press lands inside a shown suggestion box, moves the caret to the pressed
        /// cell and collapses the anchor onto it. Columns come from (x - 40) / 8 with truncation; a
        /// negative or past-the-end column becomes the line's length, so x = 10 gives -3 and the
        /// caret goes to the line end.
        /// </summary>
        private void Event_MouseDown(object sender, MouseEventArgs e)
        {
            mouseDragging = true;
            mouseDownMousePosition = Control.MousePosition;
            Point clickPosition = PointToClient(mouseDownMousePosition);
            if (!suggestionsVisible || suggestions.Length == 0 || !suggestionsBoxRect.Contains(clickPosition))
            {
                clickPosition.X -= lineNumberWidth;
                caretChar = clickPosition.X / charWidth;
                caretLine = Math.Min(topmostVisibelLineIndex + clickPosition.Y / charHeight, file.LinesAmount - 1);
                if (file.GetLine(caretLine).Length <= caretChar || caretChar < 0)
                {
                    caretChar = file.GetLine(caretLine).Length;
                }
                caretChangedChar = caretChar;
                caretSelectionStartChar = caretChar;
                caretSelectionStartLine = caretLine;
            }
        }

        /// <summary>
        /// While dragging, only the caret moves and the anchor stays where MouseDown put it, which
        /// extends the selection. The line is clamped to the range 0 to LinesAmount - 1.
        /// </summary>
        private void Event_MouseMove(object sender, MouseEventArgs e)
        {
            if (!mouseDragging)
            {
                return;
            }

            Point position = PointToClient(Control.MousePosition);
            position.X -= lineNumberWidth;
            caretChar = position.X / charWidth;
            caretLine = Math.Max(0, Math.Min(topmostVisibelLineIndex + position.Y / charHeight, file.LinesAmount - 1));
            if (file.GetLine(caretLine).Length <= caretChar || caretChar < 0)
            {
                caretChar = file.GetLine(caretLine).Length;
            }
            caretChangedChar = caretChar;
            Invalidate();
        }

        /// <summary>
        /// An unchanged screen position between press and release counts as a click; suggestions
        /// are refreshed either way.
        /// </summary>
        private void Event_MouseUp(object sender, MouseEventArgs e)
        {
            mouseDragging = false;
            if (Control.MousePosition == mouseDownMousePosition)
            {
                Event_MouseClick();
            }
            UpdateSuggestions();
        }

        /// <summary>
        /// A click inside the box picks the row under the pointer, offset by suggestionBoxTopIndex,
        /// and commits it. In the gutter without Shift, the anchor goes to the start of the caret
        /// line and the caret keeps the column MouseDown gave it. In the gutter with Shift, whole
        /// lines are selected from the anchor line to the caret line. In the text area without
        /// Shift, the anchor is set to the caret.
        /// </summary>
        private void Event_MouseClick()
        {
            Point position = PointToClient(Control.MousePosition);
            if (suggestionsVisible && suggestions.Length != 0 && suggestionsBoxRect.Contains(position))
            {
                int row = (position.Y - suggestionsBoxRect.Top) / charHeight;
                CommitSuggestionToFile(suggestions[suggestionBoxTopIndex + row]);
                return;
            }

            if (PointToClient(Control.MousePosition).X < lineNumberWidth)
            {
                if (Control.ModifierKeys != Keys.Shift)
                {
                    caretSelectionStartLine = caretLine;
                    caretSelectionStartChar = 0;
                }
                else
                {
                    // With the caret above the anchor, the caret goes to column 0 and the anchor
                    // to the end of its line; otherwise the caret goes to its line end and the
                    // anchor to column 0.
                    caretChar = caretLine < caretSelectionStartLine ? 0 : file.GetLine(caretLine).Length;
                    caretSelectionStartChar = caretLine < caretSelectionStartLine ? file.GetLine(caretSelectionStartLine).Length : 0;
                }
            }
            else if (Control.ModifierKeys != Keys.Shift)
            {
                caretSelectionStartLine = caretLine;
                caretSelectionStartChar = caretChar;
            }
            Invalidate();
        }

        /// <summary>
        /// scrollDelta is in notches, positive for the wheel rolled forward. Over a shown box it
        /// moves the selection with wrap-around; otherwise it scrolls the view one line per notch,
        /// clamped to the range 0 to the last line.
        /// </summary>
        private void Mousewheel(int mouseX, int mouseY, int scrollDelta)
        {
            if (suggestionsVisible && suggestions.Length != 0 && suggestionsBoxRect.Contains(mouseX, mouseY))
            {
                // The double modulo keeps the result non-negative: index 0, delta 1 and 5 entries
                // give (0 - 1) % 5 = -1, then (-1 + 5) % 5 = 4.
                suggestionSelectionIndex = ((suggestionSelectionIndex - scrollDelta) % suggestions.Length + suggestions.Length) % suggestions.Length;
                UpdateSuggestionBoxTopIndex();
                Invalidate(suggestionsBoxRect);
                return;
            }
            topmostVisibelLineIndex = Math.Max(0, Math.Min(file.LinesAmount - 1, topmostVisibelLineIndex - scrollDelta));
            Invalidate();
        }

        /// <summary>
        /// While a non-empty suggestion box is shown, Up, Down, Escape, Enter and Tab act on the
        /// box, and the editing block is skipped for them. Every other key goes through the editing
        /// block, and keys it handles end with the shared caret, selection and repaint step at the
        /// bottom.
        /// </summary>
        private void KeyDown_textbox_input(object sender, KeyEventArgs e)
        {
            bool handled = false;
            bool keepSelection = false;

            if (suggestionsVisible && suggestions.Length != 0)
            {
                if (e.KeyCode == Keys.Up)
                {
                    suggestionSelectionIndex = (suggestionSelectionIndex - 1 + suggestions.Length) % suggestions.Length;
                    UpdateSuggestionBoxTopIndex();
                    Invalidate(suggestionsBoxRect);
                    handled = true;
                }
                if (e.KeyCode == Keys.Down)
                {
                    suggestionSelectionIndex = (suggestionSelectionIndex + 1) % suggestions.Length;
                    UpdateSuggestionBoxTopIndex();
                    Invalidate(suggestionsBoxRect);
                    handled = true;
                }
                if (e.KeyCode == Keys.Escape)
                {
                    suggestionsVisible = false;
                    Invalidate(suggestionsBoxRect);
                    handled = true;
                }
                if (e.KeyCode == Keys.Return || e.KeyCode == Keys.Tab)
                {
                    CommitSuggestionToFile(suggestions[suggestionSelectionIndex]);
                    handled = true;
                }
            }

            if (!handled)
            {
                if (e.KeyCode == Keys.Left)
                {
                    keepSelection = e.Shift;
                    if (e.Control)
                    {
                        if (caretChar == 0)
                        {
                            caretChar = -1;
                        }
                        else
                        {
                            caretChar = file.GetLine(caretLine).LastIndexOf(' ', Math.Max(0, caretChar - 2)) + 1;
                        }
                    }
                    else
                    {
                        caretChar--;
                    }
                    if (caretChar == -1)
                    {
                        if (caretLine == 0)
                        {
                            caretChar = 0;
                        }
                        else
                        {
                            caretLine = Math.Max(0, caretLine - 1);
                            caretChar = file.GetLine(caretLine).Length;
                        }
                    }
                    caretChangedChar = caretChar;
                    handled = true;
                }

                // Ctrl jumps just past the next space: in "tp @s ~" from 0, IndexOf(' ', 1) is 2,
                // giving 3. With no further space the result 0 becomes the line end. A column of
                // length + 1 wraps to the start of the next line, and on the last line it steps
                // back to the line end.
                if (e.KeyCode == Keys.Right)
                {
                    keepSelection = e.Shift;
                    if (e.Control)
                    {
                        if (caretChar == file.GetLine(caretLine).Length)
                        {
                            caretChar = file.GetLine(caretLine).Length + 1;
                        }
                        else
                        {
                            caretChar = file.GetLine(caretLine).IndexOf(' ', caretChar + 1) + 1;
                        }
                        if (caretChar == 0)
                        {
                            caretChar = file.GetLine(caretLine).Length;
                        }
                    }
                    else
                    {
                        caretChar++;
                    }
                    if (caretChar == file.GetLine(caretLine).Length + 1)
                    {
                        caretLine++;
                        if (caretLine == file.LinesAmount)
                        {
                            caretLine--;
                            caretChar--;
                        }
                        else
                        {
                            caretChar = 0;
                        }
                    }
                    caretChangedChar = caretChar;
                    handled = true;
                }

                // Alt+Up swaps the caret line with the one above and the caret follows it; the
                // current text is saved before being overwritten. Without Alt, the caret moves up
                // one line and the column is restored from caretChangedChar below.
                if (e.KeyCode == Keys.Up)
                {
                    if (e.Alt)
                    {
                        if (caretLine != 0)
                        {
                            string currentLine = file.GetLine(caretLine);
                            file.UpdateLine(caretLine, line => file.GetLine(caretLine - 1));
                            file.UpdateLine(caretLine - 1, line => currentLine);
                            caretLine--;
                        }
                    }
                    else
                    {
                        keepSelection = e.Shift;
                        caretLine = Math.Max(0, caretLine - 1);
                    }
                    handled = true;
                }

                // Alt+Down swaps with the line below; without Alt, the caret moves down one line,
                // stopping at the last line.
                if (e.KeyCode == Keys.Down)
                {
                    if (e.Alt)
                    {
                        if (caretLine < file.LinesAmount - 1)
                        {
                            string currentLine = file.GetLine(caretLine);
                            file.UpdateLine(caretLine, line => file.GetLine(caretLine + 1));
                            file.UpdateLine(caretLine + 1, line => currentLine);
                            caretLine++;
                        }
                    }
                    else
                    {
                        keepSelection = e.Shift;
                        caretLine = Math.Min(file.LinesAmount - 1, caretLine + 1);
                    }
                    handled = true;
                }

                if (e.KeyCode == Keys.Home)
                {
                    keepSelection = e.Shift;
                    caretChar = 0;
                    caretChangedChar = 0;
                    handled = true;
                }

                if (e.KeyCode == Keys.End)
                {
                    keepSelection = e.Shift;
                    caretChar = file.GetLine(caretLine).Length;
                    caretChangedChar = caretChar;
                    handled = true;
                }

                // A selection is deleted as a whole; at the line end the next line is joined onto
                // this one; otherwise the character after the caret is removed.
                if (e.KeyCode == Keys.Delete)
                {
                    if (caretLine != caretSelectionStartLine || caretChar != caretSelectionStartChar)
                    {
                        RemoveSelectedText();
                    }
                    else if (caretChar == file.GetLine(caretLine).Length)
                    {
                        if (caretLine < file.LinesAmount - 1)
                        {
                            file.UpdateLine(caretLine, line => line + file.GetLine(caretLine + 1));
                            file.RemoveLine(caretLine + 1);
                        }
                        Invalidate(lineWithCaretAndBelowRect);
                    }
                    else
                    {
                        file.UpdateLine(caretLine, line => line.Remove(caretChar, 1));
                    }
                    handled = true;
                }

                // At column 0 the line is joined onto the previous one, and the caret lands where
                // they meet: previous "abc" and current "de" give "abc" + "de" with the caret at
                // 3. At the very start of the file nothing is removed.
                if (e.KeyCode == Keys.Back)
                {
                    if (caretLine != caretSelectionStartLine || caretChar != caretSelectionStartChar)
                    {
                        RemoveSelectedText();
                    }
                    else if (caretChar == 0 && caretLine != 0)
                    {
                        caretLine--;
                        caretChar = file.GetLine(caretLine).Length;
                        caretChangedChar = caretChar;
                        file.UpdateLine(caretLine, line => line + file.GetLine(caretLine + 1));
                        file.RemoveLine(caretLine + 1);
                        Invalidate(lineWithCaretAndBelowRect);
                    }
                    else if (caretChar != 0 || caretLine != 0)
                    {
                        file.UpdateLine(caretLine, line => line.Remove(caretChar - 1, 1));
                        caretChar--;
                        caretChangedChar = caretChar;
                    }
                    handled = true;
                }

                // Splits the line at the caret: the text after the caret becomes a new line below,
                // and the caret moves to its start.
                if (e.KeyCode == Keys.Return)
                {
                    file.InsertLine(caretLine + 1, file.GetLine(caretLine).Substring(caretChar));
                    file.UpdateLine(caretLine, line => line.Substring(0, caretChar));
                    caretLine++;
                    caretChar = 0;
                    caretChangedChar = 0;
                    Invalidate(lineWithCaretAndBelowRect);
                    handled = true;
                }

                if (e.KeyCode == Keys.Tab)
                {
                    AddTextAtCaret(new string(' ', tabSize));
                    handled = true;
                }

                // Marked handled only so the key is suppressed and the text box never sees it.
                if (e.KeyCode == Keys.Escape)
                {
                    handled = true;
                }

                if (e.Control && e.KeyCode == Keys.S)
                {
                    if (file.SaveToDisk())
                    {
                        MessageBox.Show("File saved", "M.A.P. Info");
                    }
                    else
                    {
                        MessageBox.Show("File NOT saved", "M.A.P. Error");
                    }
                    handled = true;
                }

                // Inserts a copy at the caret's own index, so the caret keeps its line number and
                // stays on the upper of the two equal lines.
                if (e.Control && e.KeyCode == Keys.D)
                {
                    file.InsertLine(caretLine, file.GetLine(caretLine));
                    Invalidate(lineWithCaretAndBelowRect);
                    handled = true;
                }

                // Without a selection the whole caret line plus a newline is copied; with one, the
                // selected span is rebuilt using the same start/end ordering as
                // RemoveSelectedText, joining lines with Environment.NewLine.
                if (e.Control && (e.KeyCode == Keys.C || e.KeyCode == Keys.X))
                {
                    keepSelection = true;
                    string copiedText = file.GetLine(caretLine) + Environment.NewLine;
                    if (caretSelectionStartChar != caretChar || caretSelectionStartLine != caretLine)
                    {
                        int startLine = Math.Min(caretLine, caretSelectionStartLine);
                        int endLine = Math.Max(caretLine, caretSelectionStartLine);
                        int startChar = startLine == endLine ? Math.Min(caretChar, caretSelectionStartChar) : startLine == caretLine ? caretChar : caretSelectionStartChar;
                        int endChar = startLine == endLine ? Math.Max(caretChar, caretSelectionStartChar) : endLine == caretLine ? caretChar : caretSelectionStartChar;
                        if (startLine == endLine)
                        {
                            copiedText = file.GetLine(startLine).Substring(startChar, endChar - startChar);
                        }
                        else
                        {
                            copiedText = file.GetLine(startLine).Substring(startChar);
                            for (int i = startLine + 1; i < endLine; i++)
                            {
                                copiedText = copiedText + Environment.NewLine + file.GetLine(i);
                            }
                            copiedText = copiedText + Environment.NewLine + file.GetLine(endLine).Substring(0, endChar);
                        }
                    }
                    Clipboard.SetText(copiedText);
                    handled = true;
                }

                // Runs after the copy above. A selection is deleted; otherwise the whole caret
                // line is removed and the caret is clamped to the new last line.
                if (e.Control && e.KeyCode == Keys.X)
                {
                    if (caretLine != caretSelectionStartLine || caretChar != caretSelectionStartChar)
                    {
                        RemoveSelectedText();
                    }
                    else
                    {
                        file.RemoveLine(caretLine);
                        caretLine = Math.Min(caretLine, file.LinesAmount - 1);
                        keepSelection = false;
                    }
                }

                if (e.Control && e.KeyCode == Keys.Space)
                {
                    suggestionsVisible = true;
                    Invalidate(suggestionsBoxRect);
                    handled = true;
                }

                // Shared step after any handled editing key: it places the caret at the preferred
                // column clamped to the line, collapses the anchor unless Shift or copy kept it,
                // repaints the old and new caret lines and refreshes suggestions.
                if (handled)
                {
                    if (file.GetLine(caretLine).Length <= caretChangedChar)
                    {
                        caretChar = file.GetLine(caretLine).Length;
                    }
                    else
                    {
                        caretChar = caretChangedChar;
                    }

                    if (!keepSelection)
                    {
                        if (caretSelectionStartChar != caretChar || caretSelectionStartLine != caretLine)
                        {
                            Invalidate();
                        }
                        caretSelectionStartChar = caretChar;
                        caretSelectionStartLine = caretLine;
                    }
                    else
                    {
                        Invalidate();
                    }

                    Invalidate(oldLineWithCaretRect);
                    Invalidate(lineWithCaretRect);
                    oldLineWithCaretRect = lineWithCaretRect;
                    UpdateSuggestions();
                }
            }

            // Suppressing the key press keeps the character out of the text box, so TextChanged
            // does not insert it a second time.
            if (handled)
            {
                e.SuppressKeyPress = true;
                e.Handled = true;
            }
        }

        /// <summary>
        /// Anchor at the file start, caret at the end of the last line, selecting everything.
        /// </summary>
        private void CtrlAPressed_textbox_input()
        {
            caretLine = file.LinesAmount - 1;
            caretChar = file.GetLine(caretLine).Length;
            caretChangedChar = caretChar;
            caretSelectionStartLine = 0;
            caretSelectionStartChar = 0;
            Invalidate();
            UpdateSuggestions();
        }

        /// <summary>
        /// Emptying the text box at the end raises this event again, which the length check turns
        /// into a no-op. Multi-line text is split on Environment.NewLine: the first piece ends the
        /// caret line, the others become new lines, and the old tail is appended to the last one.
        /// For "abXY" with the caret at 2 and pasted "1\r\n2", this gives "ab1" and "2XY" with the
        /// caret at column 1 of the new line.
        /// </summary>
        private void TextChanged_textbox_input(object sender, EventArgs e)
        {
            if (textbox_input.Text.Length == 0)
            {
                return;
            }

            string[] textLines = textbox_input.Text.Split(new[] { Environment.NewLine }, StringSplitOptions.None);
            if (textLines.Length == 1)
            {
                AddTextAtCaret(textLines[0]);
            }
            else
            {
                string afterCaretChar = file.GetLine(caretLine).Substring(caretChar);
                file.UpdateLine(caretLine, line => line.Substring(0, caretChar) + textLines[0]);
                for (int i = 1; i < textLines.Length; i++)
                {
                    file.InsertLine(caretLine + i, textLines[i]);
                }
                caretLine += textLines.Length - 1;
                caretChar = textLines.Last().Length;
                caretSelectionStartLine = caretLine;
                caretSelectionStartChar = caretChar;
                file.UpdateLine(caretLine, line => line + afterCaretChar);
                Invalidate();
            }
            textbox_input.Text = string.Empty;
        }

        /// <summary>
        /// Draws in layers: gutter, selection highlight, line numbers and text, caret, then the
        /// suggestion box on top.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics graphics = e.Graphics;
            graphics.FillRectangle(Brush.LINE_NUMBER_BACKGROUND, 0, 0, lineNumberWidth, Height);

            int startLine = Math.Min(caretLine, caretSelectionStartLine);
            int endLine = Math.Max(caretLine, caretSelectionStartLine);
            int startChar = startLine == endLine ? Math.Min(caretChar, caretSelectionStartChar) : startLine == caretLine ? caretChar : caretSelectionStartChar;
            int endChar = startLine == endLine ? Math.Max(caretChar, caretSelectionStartChar) : endLine == caretLine ? caretChar : caretSelectionStartChar;
            if (startLine != endLine || startChar != endChar)
            {
                // The first selected row starts at startChar; resetting it to 0 makes every later
                // row start at column 0, and only the last row stops at endChar.
                for (int lineIndex = startLine; lineIndex <= endLine; lineIndex++)
                {
                    int lineEnd = lineIndex == endLine ? endChar : file.GetLine(lineIndex).Length;
                    graphics.FillRectangle(Brush.TEXT_SELECTION_BACKGROUND, lineNumberWidth + selectionLeftOffset + startChar * charWidth, (lineIndex - topmostVisibelLineIndex) * charHeight + textTopOffset, (lineEnd - startChar) * charWidth, charHeight);
                    startChar = 0;
                }
            }

            // Rows run from the top visible line to the end of the file; rows below the form are
            // clipped by the graphics surface.
            for (int row = 0; row < file.LinesAmount - topmostVisibelLineIndex; row++)
            {
                int lineIndex = topmostVisibelLineIndex + row;
                string line = file.GetLine(lineIndex);
                TextRenderer.DrawText(graphics, (lineIndex + 1).ToString().PadLeft(4), font, new Point(0, row * charHeight), Color.LINE_NUMBER);

                if (line.StartsWith(commentPrefix))
                {
                    TextRenderer.DrawText(graphics, line, font, new Point(lineNumberWidth, row * charHeight), Color.COMMENT);
                    continue;
                }

                // InvalidAtIndex returns -1 for a valid line; otherwise the text from that index
                // is drawn in the error color, with spaces shown as middle dots.
                int invalidIndex = file.InvalidAtIndex(lineIndex);
                if (invalidIndex == -1)
                {
                    TextRenderer.DrawText(graphics, line, font, new Point(lineNumberWidth, row * charHeight), Color.TEXT);
                }
                else
                {
                    TextRenderer.DrawText(graphics, line.Substring(0, invalidIndex), font, new Point(lineNumberWidth, row * charHeight), Color.TEXT);
                    TextRenderer.DrawText(graphics, line.Substring(invalidIndex).Replace(" ", "·"), font, new Point(lineNumberWidth + invalidIndex * charWidth, row * charHeight), Color.ERROR);
                }

                // When the error index equals the length of a non-blank line, a tilde is drawn
                // just past the end, unless the caret sits there.
                if (line.Trim().Length > 0 && line.Length == invalidIndex)
                {
                    if (lineIndex != caretLine || caretChar != line.Length)
                    {
                        TextRenderer.DrawText(graphics, "~", font, new Point(lineNumberWidth + line.Length * charWidth, row * charHeight), Color.ERROR);
                    }
                }
            }

            if (caretVisible)
            {
                graphics.FillRectangle(Brush.TEXT, caretRect);
            }

            // Draws at most suggestionBoxSize entries starting at suggestionBoxTopIndex,
            // highlighting the one equal to suggestionSelectionIndex.
            if (suggestionsVisible && suggestions.Length != 0)
            {
                graphics.FillRectangle(Brush.SUGGESTION_BOX_BORDER, suggestionsBoxRect);
                graphics.FillRectangle(Brush.SUGGESTION_BOX_BACKGROUND, suggestionsInnerBoxRect);
                int boxX = suggestionsInnerBoxRect.X;
                int boxY = suggestionsInnerBoxRect.Y;
                for (int row = 0; row < Math.Min(suggestionBoxSize, suggestions.Length); row++)
                {
                    int rowY = boxY + row * charHeight;
                    if (suggestionBoxTopIndex + row == suggestionSelectionIndex)
                    {
                        graphics.FillRectangle(Brush.SELECTED_SUGGESTION_BACKGROUND, boxX, rowY, suggestionsInnerBoxRect.Width, charHeight);
                    }
                    TextRenderer.DrawText(graphics, suggestions[suggestionBoxTopIndex + row], font, new Point(boxX, rowY), Color.TEXT);
                }
            }
        }

        /// <summary>
        /// For wheel messages, the high word of wParam is the signed delta and the low and high
        /// words of lParam are signed screen x and y. On a little-endian machine these are bytes
        /// 2–3 and 0–1. A delta of -240 gives -2 notches, which scrolls the view down two lines; a
        /// partial delta below 120 gives 0. The message is always passed on to the base form.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_MOUSEWHEEL || m.Msg == WM_MOUSEHWHEEL)
            {
                byte[] wParam = BitConverter.GetBytes(unchecked((int)m.WParam.ToInt64()));
                byte[] lParam = BitConverter.GetBytes(unchecked((int)m.LParam.ToInt64()));
                short wheelDelta = BitConverter.ToInt16(wParam, 2);
                short screenX = BitConverter.ToInt16(lParam, 0);
                short screenY = BitConverter.ToInt16(lParam, 2);
                Rectangle clientOnScreen = RectangleToScreen(ClientRectangle);
                Mousewheel(screenX - clientOnScreen.X, screenY - clientOnScreen.Y, wheelDelta / WHEEL_DELTA);
            }
            base.WndProc(ref m);
        }

        /// <summary>
        /// Disposes designer components, if any, before the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sets the black background, the initial client size and the icon; the caption set here is
        /// replaced by the constructor.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(Form1));
            SuspendLayout();
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = System.Drawing.Color.Black;
            ClientSize = new Size(800, 381);
            Icon = (Icon)resources.GetObject("$this.Icon");
            Name = "Form1";
            Text = "M.A.P.";
            ResumeLayout(false);
        }

        /// <summary>
        /// Inside Form1 this nested class hides System.Drawing.Color, which is why the real type is
        /// always written fully qualified.
        /// </summary>
        private class Color
        {
            public static readonly System.Drawing.Color COMMENT = System.Drawing.Color.FromArgb(67, 166, 58);
            public static readonly System.Drawing.Color ERROR = System.Drawing.Color.IndianRed;
            public static readonly System.Drawing.Color LINE_NUMBER = System.Drawing.Color.RoyalBlue;
            public static readonly System.Drawing.Color LINE_NUMBER_BACKGROUND = System.Drawing.Color.FromArgb(30, 30, 30);
            public static readonly System.Drawing.Color SELECTED_SUGGESTION_BACKGROUND = System.Drawing.Color.RoyalBlue;
            public static readonly System.Drawing.Color SUGGESTION_BOX_BACKGROUND = System.Drawing.Color.FromArgb(30, 30, 30);
            public static readonly System.Drawing.Color SUGGESTION_BOX_BORDER = System.Drawing.Color.Gray;
            public static readonly System.Drawing.Color TEXT = System.Drawing.Color.White;
            public static readonly System.Drawing.Color TEXT_SELECTION_BACKGROUND = System.Drawing.Color.CornflowerBlue;
        }

        /// <summary>
        /// Brushes are built once from the matching colors and shared by every paint call and every
        /// instance.
        /// </summary>
        private class Brush
        {
            public static readonly System.Drawing.Brush COMMENT = new SolidBrush(Color.COMMENT);
            public static readonly System.Drawing.Brush LINE_NUMBER_BACKGROUND = new SolidBrush(Color.LINE_NUMBER_BACKGROUND);
            public static readonly System.Drawing.Brush SELECTED_SUGGESTION_BACKGROUND = new SolidBrush(Color.SELECTED_SUGGESTION_BACKGROUND);
            public static readonly System.Drawing.Brush SUGGESTION_BOX_BACKGROUND = new SolidBrush(Color.SUGGESTION_BOX_BACKGROUND);
            public static readonly System.Drawing.Brush SUGGESTION_BOX_BORDER = new SolidBrush(Color.SUGGESTION_BOX_BORDER);
            public static readonly System.Drawing.Brush TEXT = new SolidBrush(Color.TEXT);
            public static readonly System.Drawing.Brush TEXT_SELECTION_BACKGROUND = new SolidBrush(Color.TEXT_SELECTION_BACKGROUND);
        }
    }
}
