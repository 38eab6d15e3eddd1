/*
 * Suggests selectors for a score holder, adding limit=1 to the suggestions when multiple holders
 * are not allowed, and accepts any non-empty first word.
 */
namespace MAP.Objects
{
    public class ScoreholderSelectorArgumentComponent : Argument
    {
        private readonly bool allowMultiple;

        public ScoreholderSelectorArgumentComponent(string name, bool allowMultiple) : base(name)
        {
            this.allowMultiple = allowMultiple;
        }

        public override string[] GetSuggestions(string input)
        {
            // The flag only chooses between these two suggestion sets.
            if (allowMultiple)
            {
                return new string[] { "@a", "@e", "@p", "@r", "@s" };
            }
            return new string[] { "@a[limit=1]", "@e[limit=1]", "@p", "@r", "@s" };
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            input = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));
            charactersValidated = input.Length;
            return charactersValidated > 0;
        }
    }
}
