/*
 * Validates three space-separated integer coordinates, each optionally prefixed by '~' or '^', and
 * suggests the all-relative forms.
 */
using System;
using System.Linq;

namespace MAP.Objects
{
    public class IntegerTrioArgumentComponent : Argument
    {
        public IntegerTrioArgumentComponent(string name) : base(name)
        {
        }

        public override string[] GetSuggestions(string input)
        {
            return new string[] { "~ ~ ~", "^ ^ ^" };
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            charactersValidated = 0;
            char[] relativeCharacters = new char[] { '~', '^' };
            int indexOfSpace1 = input.IndexOf(' ');
            int indexOfSpace2 = input.IndexOf(' ', indexOfSpace1 + 1);
            int indexOfSpace3 = input.IndexOf(' ', indexOfSpace2 + 1);
            // Fewer than two spaces leaves no third coordinate. With no space at all, both indexes
            // are -1, so this check rejects that case as well.
            if (indexOfSpace2 == -1)
            {
                return false;
            }
            string input1 = input.Substring(0, indexOfSpace1);
            string input2 = input.Substring(indexOfSpace1 + 1, indexOfSpace2 - (indexOfSpace1 + 1));
            string input3 = indexOfSpace3 == -1 ? input.Substring(indexOfSpace2 + 1) : input.Substring(indexOfSpace2 + 1, indexOfSpace3 - (indexOfSpace2 + 1));
            // A leading '~' or '^' is stripped and an empty remainder becomes "0", so a bare "~"
            // parses as 0; every other part must be an int.
            bool isValid = new[] { input1, input2, input3 }.All(coordinate => int.TryParse(relativeCharacters.Contains(coordinate.FirstOrDefault()) ? coordinate.Substring(1).PadLeft(1, '0') : coordinate, out _));
            int relativeSymbols = 0;
            if (input1.Length > 0 && relativeCharacters.Contains(input1[0]))
            {
                input1 = input1.Substring(1);
                relativeSymbols++;
            }
            if (input2.Length > 0 && relativeCharacters.Contains(input2[0]))
            {
                input2 = input2.Substring(1);
                relativeSymbols++;
            }
            if (input3.Length > 0 && relativeCharacters.Contains(input3[0]))
            {
                input3 = input3.Substring(1);
                relativeSymbols++;
            }
            if (isValid)
            {
                // For "~1 ^ 3 north" the stripped parts are "1", "" and "3" with two symbols, so 1
                // + 1 + 0 + 1 + 1 + 2 = 6 characters, the length of "~1 ^ 3".
                charactersValidated = input1.Length + 1 + input2.Length + 1 + input3.Length + relativeSymbols;
            }
            return isValid;
        }
    }
}
