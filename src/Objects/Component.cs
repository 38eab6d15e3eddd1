/*
 * Defines the base for each syntax piece: it gives suggestions, and says whether it accepts the
 * input's start and how many characters it used.
 */
using System.Diagnostics;

namespace MAP.Objects
{
    [DebuggerDisplay("{DebugString}")]
    public abstract class Component
    {
        public abstract string[] GetSuggestions(string input);
        public abstract bool ValidateInput(string input, out int charactersValidated);

        public virtual string DebugString => "UNNAMED";
    }
}
