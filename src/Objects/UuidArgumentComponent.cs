/*
 * Accepts a token only if the whole of it is a lowercase hyphenated 8-4-4-4-12 hex identifier, and
 * offers no suggestions.
 */
using System.Text.RegularExpressions;

namespace MAP.Objects
{
    public class UuidArgumentComponent : Argument
    {
        public UuidArgumentComponent(string name) : base(name) { }

        public override string[] GetSuggestions(string input)
        {
            return new string[0];
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            input = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));

            // The anchors require the whole first token to match. Uppercase hex digits are not in
            // the character class, so they are rejected.
            var regex = new Regex("^([a-f0-9]{8})(-)([a-f0-9]{4})(-)([a-f0-9]{4})(-)([a-f0-9]{4})(-)([a-f0-9]{12})$");

            bool Valid = regex.IsMatch(input);
            // A match consumes the whole token. Any failure validates 0.
            charactersValidated = Valid ? input.Length : 0;
            return Valid;
        }
    }
}
