/*
 * Accepts the first space-delimited word when it parses as an int, and offers no suggestions.
 */
using System;

namespace MAP.Objects
{
    public class IntegerArgumentComponent : Argument
    {
        public IntegerArgumentComponent(string name) : base(name)
        {
        }

        public override string[] GetSuggestions(string input)
        {
            return new string[0];
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            input = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));
            charactersValidated = 0;
            // Values outside the Int32 range, such as 3000000000, and relative forms such as "~"
            // fail here.
            if (int.TryParse(input, out _))
            {
                charactersValidated = input.Length;
                return true;
            }
            return false;
        }
    }
}
