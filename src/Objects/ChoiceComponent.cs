/*
 * Accepts the first space-delimited token of the input only if it equals one of a fixed set of
 * words, and offers that whole set as suggestions whatever has been typed.
 */
using System;
using System.Linq;

namespace MAP.Objects
{
    public class ChoiceComponent : Component
    {
        private readonly string[] Options;

        public ChoiceComponent(params string[] options)
        {
            Options = options;
        }

        public override string DebugString => String.Join("|", Options);

        public override string[] GetSuggestions(string input)
        {
            return Options;
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            input = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));//just parse first
            bool Valid = Options.Contains(input);
            // A match counts only the token, so options "on" and "off" with input "off 5" validate
            // 3 characters. A miss validates 0.
            charactersValidated = Valid ? input.Length : 0;
            return Valid;
        }
    }
}
