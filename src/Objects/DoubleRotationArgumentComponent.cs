/*
 * Accepts two space-separated numbers, each of which may start with "~". Only the literal
 * suggestion "~ ~" is offered.
 */
using System;
using System.Linq;

namespace MAP.Objects
{
    // (xrot,yrot)
    public class DoubleRotationArgumentComponent : Argument
    {
        public DoubleRotationArgumentComponent(string name) : base(name) { }

        public override string[] GetSuggestions(string input)
        {
            return new string[] { "~ ~" };
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            charactersValidated = 0;

            // A single token can never satisfy the pair, so input without a space fails at once
            // with 0 validated.
            if (!input.Contains(" "))
                return false;

            int nextSpaceIndex = input.IndexOf(' ');
            int afterSpaceIndex = input.IndexOf(' ', nextSpaceIndex + 1);

            string firstArg = input.Substring(0, nextSpaceIndex);
            // The second token ends at the next space if there is one, or otherwise at the end of
            // the input.
            string secondArg = afterSpaceIndex == -1
                ? input.Substring(nextSpaceIndex + 1)
                : input.Substring(nextSpaceIndex + 1, afterSpaceIndex - (nextSpaceIndex + 1));

            // A leading tilde is removed before parsing. PadLeft turns a bare "~" into "0", so a
            // lone tilde counts as a valid angle, while an empty token such as the one from a
            // leading space fails.
            bool validated = new[] { firstArg, secondArg }.All(angle => double.TryParse(angle.StartsWith("~") ? angle.Substring(1).PadLeft(1, '0') : angle, out double _));
            //remove preceding tilde and account for it in charactersValidated
            int tildeCount = 0;
            if (firstArg.Length > 0 && firstArg[0].Equals('~'))
            {
                firstArg = firstArg.Substring(1);
                tildeCount++;
            }

            if (secondArg.Length > 0 && secondArg[0].Equals('~'))
            {
                secondArg = secondArg.Substring(1);//remove preceding tilde
                tildeCount++;
            }

            if (validated)
            {
                // The stripped lengths plus the space and the removed tildes rebuild the consumed
                // span. For "~ ~5 x" this is 0+1+1+2 = 4, which covers "~ ~5".
                charactersValidated = firstArg.Length + 1 + secondArg.Length + tildeCount;
            }

            return validated;
        }
    }
}
