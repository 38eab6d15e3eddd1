/*
 * Drives the editor window through its private input textbox, using reflection to reach the
 * textbox, the edited File and the protected key and drop handlers. Each test opens a fresh
 * temporary file, three lines unless it opens its own. It then sends keys or sets the textbox text
 * as typing would, and reads every line back from the File to check the edit.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace MAP.Tests
{
    /// <summary>The editing keys, sent to the window's own input textbox as a person's keys reach it.</summary>
    public class Form1Tests : IDisposable
    {
        /// <summary>
        /// These flags find the private fields and the protected OnKeyDown and OnDragDrop methods.
        /// </summary>
        private const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;
        private Form1 form;
        private SpecialTextbox input;

        public Form1Tests()
        {
            EditorData.Load();
            Open(EditorData.WriteFile("say one", "say two", "say three"));
        }

        private void Open(string path)
        {
            // Disposes the window opened by the constructor when a test opens a different file.
            form?.Dispose();
            form = new Form1(path);
            input = (SpecialTextbox)typeof(Form1).GetField("textbox_input", Private).GetValue(form);
        }

        public void Dispose() => form.Dispose();

        /// <summary>
        /// Calls the protected OnKeyDown directly, so the textbox handles the key as if it were
        /// pressed.
        /// </summary>
        private void Press(Keys keys) => typeof(Control).GetMethod("OnKeyDown", Private).Invoke(input, new object[] { new KeyEventArgs(keys) });

        /// <summary>
        /// Setting Text stands in for typing. The tests expect it to insert at the caret in the
        /// current line, replacing any selection.
        /// </summary>
        private void Type(string text) => input.Text = text;

        private File EditedFile() => (File)typeof(Form1).GetField("file", Private).GetValue(form);

        private string[] Lines()
        {
            var file = EditedFile();
            var lines = new string[file.LinesAmount];
            for (int i = 0; i < lines.Length; i++)
            {
                lines[i] = file.GetLine(i);
            }
            return lines;
        }

        [Fact]
        public void TypingEnterBackspaceDeleteAndTabEditAtTheCaret()
        {
            Type("x");
            Press(Keys.End);
            Press(Keys.Return);
            Type("kill @e");
            Press(Keys.Back);
            Press(Keys.Home);
            Press(Keys.Delete);
            Press(Keys.Tab);

            Assert.Equal(new[] { "xsay one", "    ill @", "say two", "say three" }, Lines());

            // Backspace at the start of a line joins that line onto the end of the line above.
            Press(Keys.Home);
            Press(Keys.Back);
            Assert.Equal(new[] { "xsay one    ill @", "say two", "say three" }, Lines());
        }

        [Fact]
        public void CtrlDDuplicatesAndAltUpDownMoveTheLine()
        {
            // Ctrl+D copies the caret's line below it. Alt+Up then moves the caret's line up, and
            // the caret goes with it, so "!" lands on the moved line.
            Press(Keys.Down);
            Press(Keys.D | Keys.Control);
            Assert.Equal(new[] { "say one", "say two", "say two", "say three" }, Lines());

            Press(Keys.Up | Keys.Alt);
            Type("!");
            Assert.Equal(new[] { "!say two", "say one", "say two", "say three" }, Lines());

            // Two Alt+Down presses carry the edited line from index 0 to index 2.
            Press(Keys.Down | Keys.Alt);
            Press(Keys.Down | Keys.Alt);
            Assert.Equal(new[] { "say one", "say two", "!say two", "say three" }, Lines());
        }

        [Fact]
        public void ShiftSelectionAndCtrlAAreReplacedByWhatIsTyped()
        {
            Press(Keys.Right | Keys.Shift);
            Press(Keys.Down | Keys.Shift);
            Type("S");
            Assert.Equal(new[] { "Say two", "say three" }, Lines());

            // The Ctrl+A action is held in a private delegate field and invoked directly. Typing
            // then replaces every line with a single one.
            var ctrlA = (Delegate)typeof(SpecialTextbox).GetField("ctrl_a_pressed", Private).GetValue(input);
            ctrlA.DynamicInvoke();
            Type("list");
            Assert.Equal(new[] { "list" }, Lines());
        }

        [Fact]
        public void PastingSeveralLinesKeepsTheirOrder()
        {
            Press(Keys.Right);
            Press(Keys.Right);
            Press(Keys.Right);
            Type("1" + Environment.NewLine + "say 2" + Environment.NewLine + "say 3");
            Type("!");

            Assert.Equal(new[] { "say1", "say 2", "say 3! one", "say two", "say three" }, Lines());
        }

        [Fact]
        public void ASuggestionCommittedAtTheLineStartReplacesTheFirstWord()
        {
            Open(EditorData.WriteFile("sa hi"));
            // Ctrl+Space opens suggestions for the partial first word, and Tab commits one,
            // replacing "sa" rather than appending to it.
            Press(Keys.Space | Keys.Control);
            Press(Keys.Tab);

            Assert.Equal(new[] { "say hi" }, Lines());
        }

        [Fact]
        public void ADroppedShorterFileIsEditedFromItsStart()
        {
            Press(Keys.Down);
            Press(Keys.Down);
            Press(Keys.End);
            var drop = new DataObject(DataFormats.FileDrop, new[] { EditorData.WriteFile("kill @e") });
            // OnDragDrop is invoked on the form with a FileDrop payload that names one temporary
            // file.
            typeof(Control).GetMethod("OnDragDrop", Private).Invoke(form, new object[] { new DragEventArgs(drop, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy) });
            Press(Keys.End);
            Type("[type=pig]");

            Assert.Equal(new[] { "kill @e[type=pig]" }, Lines());
        }

        [Fact]
        public void AnEmptyFileAndACutOfTheOnlyLineLeaveALineToTypeIn()
        {
            // A file with no lines still offers one line to type into, and that line saves.
            string path = EditorData.WriteFile();
            Open(path);
            Type("say hi");
            Assert.True(EditedFile().SaveToDisk());
            Assert.Equal(new[] { "say hi" }, System.IO.File.ReadAllLines(path));

            Press(Keys.X | Keys.Control);
            Type("kill");
            Assert.Equal(new[] { "kill" }, Lines());
        }
    }
}
