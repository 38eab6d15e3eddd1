/*
 * Accepts an NBT compound only when it starts with '{', consuming through the matching '}', and
 * offers no suggestions.
 */
namespace MAP.Objects
{
    public class NbtCompoundArgumentComponent : Argument
    {
        public NbtCompoundArgumentComponent(string name) : base(name)
        {
        }

        public override string[] GetSuggestions(string input)
        {
            return new string[0];
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            if (input.StartsWith("{"))
            {
                // An unbalanced "{a:{b:1}" yields -1 + 1 = 0 and is rejected.
                charactersValidated = IndexOfClosingBracket(input) + 1;
            }
            else
            {
                charactersValidated = 0;
            }
            return charactersValidated > 0;
        }
    }
}
