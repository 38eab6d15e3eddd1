/*
 * Holds a text file's lines in memory with a parallel list of
 * CommandStructure.CommandIsInvalidAtIndex results, one per line at the same index. Each edit
 * changes a line, recomputes or shifts its entry and sets Modified; SaveToDisk writes the lines
 * back and clears it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace MAP 
{
    public class File 
    {
        private readonly string filePath;
        private readonly List<string> content;
        /// <summary>
        /// Kept the same length as content; any insert or removal must be mirrored here or the
        /// indices drift apart.
        /// </summary>
        private readonly List<int> invalidAtIndex = new List<int>();


        public File(string filePath) 
        {
            this.filePath = filePath;
            content = System.IO.File.ReadLines(filePath).ToList();
            if (content.Count == 0) content.Add(string.Empty);
            for (int i = 0; i < content.Count; i++)
            {
                invalidAtIndex.Add(CommandStructure.CommandIsInvalidAtIndex(content[i]));
            }
        }

        public bool SaveToDisk() 
        {
            // Any write failure returns false and leaves Modified set, so the changes stay flagged
            // as unsaved.
            try
            {
                System.IO.File.WriteAllLines(filePath, content);
                Modified = false;
                return true;
            }
            catch
            {
                return false;
            }
        }

        public int LinesAmount => content.Count;

        public bool Modified { get; private set; }

        public string GetLine(int lineNumber) 
        {
            return content[lineNumber];
        }

        public void UpdateLine(int lineNumber, Func<string, string> function) 
        {
            content[lineNumber] = function(content[lineNumber]);
            Modified = true;
            invalidAtIndex[lineNumber] = CommandStructure.CommandIsInvalidAtIndex(content[lineNumber]);
        }
        public void InsertLine(int lineNumber, string line)
        {
            content.Insert(lineNumber, line);
            Modified = true;
            invalidAtIndex.Insert(lineNumber, CommandStructure.CommandIsInvalidAtIndex(line));
        }
        public void RemoveLine(int lineNumber)
        {
            content.RemoveAt(lineNumber);
            Modified = true;
            invalidAtIndex.RemoveAt(lineNumber);
            // Removing the last line adds an empty one back, keeping at least one line.
            if (content.Count == 0) InsertLine(0, string.Empty);
        }

        public int InvalidAtIndex(int lineNumber) 
        {
            return invalidAtIndex[lineNumber];
        }
    }
}
