/*
 * Accepts one word or one double-quoted span and offers no suggestions.
 */
using System;

namespace MAP.Objects
{
    public class StringArgumentComponent : Argument
    {
        public StringArgumentComponent(string name) : base(name) { }

        public override string[] GetSuggestions(string input)
        {
            return new string[0];
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            if (input.StartsWith("\""))
            {
                // Searching from 1 finds the closing quote, so "\"a b\" c" validates 5, quotes
                // included. Without a closing quote IndexOf gives -1, the count becomes 0, and
                // validation fails.
                charactersValidated = input.IndexOf("\"", 1) + 1;
            }
            else
            {
                input = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));
                charactersValidated = input.Length;
            }

            // Empty input, or input that starts with a space, also gives 0 and is rejected.
            return charactersValidated > 0;
        }
    }
}
