/*
 * Accepts three space-separated float coordinates, each of which may start with "~" or "^", and
 * suggests the all-tilde or all-caret forms.
 */
using System;
using System.Linq;

namespace MAP.Objects
{
    public class FloatTrioArgumentComponent : Argument
    {
        public FloatTrioArgumentComponent(string name) : base(name) { }

        public override string[] GetSuggestions(string input)
        {
            return new string[] { "~ ~ ~", "^ ^ ^" };
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            charactersValidated = 0;
            char[] validPrefixes = { '~', '^' };

            int firstSpaceIndex = input.IndexOf(' ');
            int secondSpaceIndex = input.IndexOf(' ', firstSpaceIndex + 1);
            int thirdSpaceIndex = input.IndexOf(' ', secondSpaceIndex + 1);

            // At least two spaces are needed. With no space, firstSpaceIndex is -1, the second
            // search starts at 0 and also returns -1, so both cases stop here before any Substring
            // call.
            if (secondSpaceIndex == -1)
                return false;

            string firstArg = input.Substring(0, firstSpaceIndex);
            string secondArg = input.Substring(firstSpaceIndex + 1, secondSpaceIndex - (firstSpaceIndex + 1));
            // The third token runs to the next space if one exists, or otherwise to the end of the
            // input.
            string thirdArg = thirdSpaceIndex == -1
                ? input.Substring(secondSpaceIndex + 1)
                : input.Substring(secondSpaceIndex + 1, thirdSpaceIndex - (secondSpaceIndex + 1));

            // An empty token parses as it is and fails because its FirstOrDefault is '\0'. A bare
            // prefix is padded to "0" and accepted.
            bool validated = new[] { firstArg, secondArg, thirdArg }.All(coordinate => float.TryParse(validPrefixes.Contains(coordinate.FirstOrDefault()) ? coordinate.Substring(1).PadLeft(1, '0') : coordinate, out float _));
            int prefixes = 0;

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

            if (thirdArg.Length > 0 && validPrefixes.Contains(thirdArg[0]))
            {
                thirdArg = thirdArg.Substring(1);
                prefixes++;
            }

            if (validated)
            {
                // For "~ ~1 ^-2 x", the stripped lengths 0, 1 and 2 plus two spaces and three
                // prefixes give 8, the length of "~ ~1 ^-2".
                charactersValidated = firstArg.Length + 1 + secondArg.Length + 1 + thirdArg.Length + prefixes;
            }

            return validated;
        }
    }
}
