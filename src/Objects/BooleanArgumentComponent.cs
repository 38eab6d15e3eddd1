/*
 * Matches the word true or false at the start of the input and always suggests both.
 */
namespace MAP.Objects
{
    public class BooleanArgumentComponent : Argument
    {
        public BooleanArgumentComponent(string name) : base(name)
        {
        }

        public override string[] GetSuggestions(string input)
        {
            return new string[] { "true", "false" };
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            // Only the prefix is tested, so "trueish" passes with 4 characters validated and "ish"
            // left over.
            if (input.StartsWith("true"))
            {
                charactersValidated = 4;
                return true;
            }
            else if (input.StartsWith("false"))
            {
                charactersValidated = 5;
                return true;
            }
            else
            {
                charactersValidated = 0;
                return false;
            }
        }
    }
}
