/*
 * Accepts an item predicate as any non-empty text up to the first space, without checking its
 * content, and offers no suggestions.
 */
namespace MAP.Objects
{
    public class ItemPredicateComponent : Argument
    {
        public ItemPredicateComponent(string name) : base(name)
        {
        }

        public override string[] GetSuggestions(string input)
        {
            return new string[0];
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            input = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));
            charactersValidated = input.Length;
            return charactersValidated > 0;
        }
    }
}
