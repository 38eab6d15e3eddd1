/*
 * Validates the first word as either a single int or a range "a..b" in which either end may be
 * left out, and offers no suggestions.
 */
namespace MAP.Objects
{
    public class IntegerRangeArgumentComponent : Argument
    {
        public IntegerRangeArgumentComponent(string name) : base(name)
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
            if (int.TryParse(input, out _))
            {
                charactersValidated = input.Length;
                return true;
            }
            // Without ".." the word is neither an int nor a range.
            int indexOfBorders = input.IndexOf("..");
            if (indexOfBorders == -1)
            {
                return false;
            }
            string leftInput = input.Substring(0, indexOfBorders);
            string rightInput = input.Substring(indexOfBorders + 2, input.Length - (indexOfBorders + 2));
            bool isLeftInteger = int.TryParse(leftInput, out int fromValue);
            bool isRightInteger = int.TryParse(rightInput, out int toValue);
            // Each end must be empty or an int, and when both are given the left may not exceed
            // the right. "1..5" validates 4 characters, "..3" and "2.." pass, and "5..1" fails.
            bool isValid = (leftInput.Equals(string.Empty) || isLeftInteger) && (rightInput.Equals(string.Empty) || isRightInteger) && (!isLeftInteger || !isRightInteger || fromValue <= toValue);
            if (isValid)
            {
                charactersValidated = input.Length;
            }
            return isValid;
        }
    }
}
