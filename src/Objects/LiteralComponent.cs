/*
 * Accepts only a single exact word as the first token and suggests that word.
 */
namespace MAP.Objects
{
    public class LiteralComponent : Component
    {
        private readonly string Option;

        public LiteralComponent(string option)
        {
            Option = option;
        }

        public override string[] GetSuggestions(string input)
        {
            return new string[1] { Option };
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            input = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));//just parse first
            // String.Equals here is ordinal and case-sensitive. A null input token gives false,
            // not an exception.
            bool Valid = Option.Equals(input);
            charactersValidated = Valid ? input.Length : 0;
            return Valid;
        }

        /// <summary>
        /// A null option is shown as empty so the debugger display does not break.
        /// </summary>
        public override string DebugString => Option ?? "";
    }
}
