/*
 * Wraps another component so that empty input is also accepted, and passes suggestions and all
 * other input through to it.
 */
namespace MAP.Objects
{
    public class OptionalComponent : Component
    {
        private readonly Component component;
        public OptionalComponent(Component optionalComponent) { component = optionalComponent; }

        public override string[] GetSuggestions(string input)
        {
            return component.GetSuggestions(input);
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            // Only exactly empty input skips the inner check. Input that is non-empty but rejected
            // still returns the inner component's false, so this does not skip bad text.
            if (input.Equals(string.Empty))
            {
                charactersValidated = 0;
                return true;
            }
            return component.ValidateInput(input, out charactersValidated);
        }

        /// <summary>
        /// Brackets mark the wrapped syntax as optional in the debug display.
        /// </summary>
        public override string DebugString => "[" + component.DebugString + "]";
    }
}
