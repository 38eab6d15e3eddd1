/*
 * Accepts two space-separated float coordinates, each of which may start with "~" or "^". "~ ~" is
 * the only suggestion.
 */
using System;
using System.Linq;

namespace MAP.Objects
{
    public class FloatDuoArgumentComponent : Argument
    {
        public FloatDuoArgumentComponent(string name) : base(name) { }

        public override string[] GetSuggestions(string input)
        {
            return new string[] { "~ ~" };
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            charactersValidated = 0;
            char[] validPrefixes = { '~', '^' };

            // Without a space the input cannot hold two tokens, so it is rejected with 0
            // validated.
            if (!input.Contains(" "))
                return false;

            int nextSpaceIndex = input.IndexOf(' ');
            int afterSpaceIndex = input.IndexOf(' ', nextSpaceIndex + 1);

            string firstArg = input.Substring(0, nextSpaceIndex);
            string secondArg = afterSpaceIndex == -1
                ? input.Substring(nextSpaceIndex + 1)
                : input.Substring(nextSpaceIndex + 1, afterSpaceIndex - (nextSpaceIndex + 1));

            // FirstOrDefault yields '\0' for an empty token. That is not a prefix, so the empty
            // string is parsed as it is and fails. A bare prefix is padded to "0" and passes.
            bool validated = new[] { firstArg, secondArg }.All(coordinate => float.TryParse(validPrefixes.Contains(coordinate.FirstOrDefault()) ? coordinate.Substring(1).PadLeft(1, '0') : coordinate, out float _));
            int prefixes = 0;

            // Prefixes are removed after validation only so that the count below can add each one
            // back separately.
            if (firstArg.Length > 0 && validPrefixes.Contains(firstArg[0]))
            {
                firstArg = firstArg.Substring(1);
                prefixes++;
            }

            if (secondArg.Length > 0 && validPrefixes.Contains(secondArg[0]))
            {
                secondArg = secondArg.Substring(1);
                prefixes++;
            }

            if (validated)
            {
                // For "^1 2 rest", the first token loses "^" and the count is 1+1+1+1 = 4, which
                // covers "^1 2".
                charactersValidated = firstArg.Length + 1 + secondArg.Length + prefixes;
            }

            return validated;
        }
    }
}
