/*
 * Accepts one float token that may start with "~" and suggests "~".
 */
using System;

namespace MAP.Objects
{
    public class FloatRotationArgumentComponent : Argument
    {
        public FloatRotationArgumentComponent(string name) : base(name) { }

        public override string[] GetSuggestions(string input)
        {
            return new string[] { "~" };
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            // Only the part before the first space is validated.
            input = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));//just parse first
            charactersValidated = 0;

            bool prefixed = input.StartsWith("~");
            if (prefixed)
                input = input.Substring(1);

            // The tilde has already been removed, so a bare "~" leaves an empty string. It is
            // padded to "0" and passes. An unprefixed empty token is not padded and fails.
            bool validated = float.TryParse(prefixed ? input.PadLeft(1, '0') : input, out float _);

            if (validated)
            {
                // "~90 x" validates 2+1 = 3 characters.
                charactersValidated = input.Length + (prefixed ? 1 : 0);
            }

            return validated;
        }
    }
}
