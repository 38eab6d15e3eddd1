using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace MAP.Objects
{
    public class EntitySelectorArgumentComponent : Argument
    {
        private readonly bool allowMultiple;
        private readonly bool onlyPlayerType;

        public EntitySelectorArgumentComponent(string name, bool allowMultiple, bool onlyPlayerType) : base(name)
        {
            this.allowMultiple = allowMultiple;
            this.onlyPlayerType = onlyPlayerType;
        }

        public override string[] GetSuggestions(string input)
        {
            if (onlyPlayerType)
            {
                if (allowMultiple)
                {
                    return new string[] { "@a", "@e[type=player]", "@p", "@r", "@s" };
                }
                return new string[] { "@a[limit=1]", "@e[limit=1, type=player]", "@p", "@r", "@s" };
            }
            else
            {
                if (allowMultiple)
                {
                    return new string[] { "@a", "@e", "@p", "@r", "@s" };
                }
                return new string[] { "@a[limit=1]", "@e[limit=1]", "@p", "@r", "@s" };
            }
            
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            // There are 5 possible entities that indicate a player: "@p", "@r", "@s", "@a", "@e[type=player]".
            string selector = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));
            // This array is a reference of valid selectors names. If the selector is just the name, it is valid by itself (i.e. "@p", "@r" or "@s").
            string[] validSelectors;
            if (onlyPlayerType)
            {
                  validSelectors = allowMultiple ? new string[] { "@a", "@p", "@r", "@s" } : new string[] { "@p", "@r", "@s" };
            }
            else
            {
                validSelectors = allowMultiple ? new string[] { "@a", "@e", "@p", "@r", "@s" } : new string[] { "@p", "@r", "@s" };
            }
            if (selector.Length == 2 && validSelectors.Contains(selector))
            {
                charactersValidated = 2;
                return true;
            }
            if (input.Length > 2) // Selectors can't be less than 2 chars.
            {
                if (input[2].Equals('['))
                {
                    int indexOfBracket = input.IndexOf("]");
                    if (indexOfBracket != -1)
                    {
                        charactersValidated = indexOfBracket + 1;
                        // The strings after the first "[" char until the first "]" char are valid if the selector allows multiple entities,
                        // is valid by itself OR the selector string contains "limit=1".
                        if (allowMultiple || validSelectors.Contains(input.Substring(0, 2)) || input.Substring(0, indexOfBracket).Replace(" ", string.Empty).Contains("limit=1"))
                        {
                            // This checks for "@e" the other selectors if valid without this check.
                            if (!onlyPlayerType || input.Substring(0, 2) != "@e" || input.Substring(0, indexOfBracket).Replace(" ", string.Empty).Contains("type=player"))
                            {
                                return true;
                            }
                        }
                    }
                }
            }

            // UUID entity selector, only character validations for '-'. But also limit the UUID to 8 4 4 4 12 positions (for legibility sake).
            Regex uuidRegex = new Regex("^([a-f0-9]{8})(-)([a-f0-9]{4})(-)([a-f0-9]{4})(-)([a-f0-9]{4})(-)([a-f0-9]{12})$");
            if (uuidRegex.IsMatch(selector)) // The UUID is the whole first word of the input.
            {
                charactersValidated = selector.Length;
                return true;
            }
            // Any other word is a player name, which never starts with '@'.
            charactersValidated = selector.Length;
            return charactersValidated != 0 && !selector.StartsWith("@");
        }
    }
}
