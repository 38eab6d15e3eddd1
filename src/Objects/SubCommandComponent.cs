using System.Linq;
using System.Collections.Generic;

namespace MAP.Objects
{
    public class SubCommandComponent : Component
    {
        public readonly string CommandSetName;

        public SubCommandComponent(string commandSetName)
        {
            CommandSetName = commandSetName;
        }

        public override string DebugString => $" ... Subcommand from {CommandSetName}";

        public override string[] GetSuggestions(string input)
        {
            return CommandStructure.GetSuggestions(input, CommandStructure.CommandLists[CommandSetName]);
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            charactersValidated = 0;

            var tuples = CommandStructure.CommandLists[CommandSetName].Select(command => {
                int charactersInnerValidated = 0;
                command.GetComponent(input, out int chars, out List<Component> commandComponents)?.ValidateInput(input.Substring(chars), out charactersInnerValidated);//validate command args
                return new System.Tuple<List<Component>,int>(commandComponents, chars + charactersInnerValidated);
            }).ToList();

            //find chars validated in command with longest validation
            int maxCharactersValidated = tuples.Max(tuple => tuple.Item2);

            //grab list of components directly after command (if more than 1 command matches input sequence, just pick first)
            List<Component> components = tuples.First(tuple => tuple.Item2 == maxCharactersValidated).Item1;

            if (maxCharactersValidated == 0)//if nothing validated, break
            {
                charactersValidated = 0;
                return false;
            }
            charactersValidated = maxCharactersValidated;

            if (charactersValidated < input.Length)//if some string left over, try validate a space
            {
                //If the first character was a space the space is not included in validated (cosmetic)
                if (input[charactersValidated].Equals(' ') && components.Count > 0)
                {
                    if (!(charactersValidated == input.Length - 1 && components.All(component => component is OptionalComponent)))
                        charactersValidated++;
                }
            }

            return components.Count == 0;//if more components after this command
        }
    }
}
