/*
 * Accepts one float token with an optional one-letter "d", "s" or "t" suffix and offers no
 * suggestions.
 */
using System;

namespace MAP.Objects
{
    public class TimeArgumentComponent : Argument
    {
        public TimeArgumentComponent(string name) : base(name) { }

        public override string[] GetSuggestions(string input)
        {
            return new string[0];
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            // Only the text before the first space is considered.
            input = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));//just parse first
            charactersValidated = 0;

            // Only one trailing letter is removed. "20t" becomes "20", but "20dd" keeps a "d" and
            // fails to parse.
            bool suffixed = input.EndsWith("d") || input.EndsWith("s") || input.EndsWith("t");
            if (suffixed)
                input = input.Substring(0, input.Length - 1);

            bool validated = float.TryParse(input, out float _);

            if (validated)
            {
                // The suffix is counted back in, so "20t" validates 3.
                charactersValidated = input.Length + (suffixed ? 1 : 0);
            }

            return validated;
        }
    }
}
