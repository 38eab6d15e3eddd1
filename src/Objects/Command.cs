using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace MAP.Objects
{
    [DebuggerDisplay("{DebugString}")]
    public class Command
    {
        private readonly Component[] Components;

        public Command(params Component[] components)
        {
            this.Components = components;
        }

        public Component Get(int index)
        {
            return Components[index];
        }

        public int Length
        {
            get { return Components.Length; }
        }

        public string DebugString
        {
            get
            {
                return string.Join(" ", Components.Select(component => component.DebugString));
            }
        }

        /**
        * Returns a list of possible strings that can fit the latest argument of the user input that has not been finished typing of the command
        **/
        public string[] GetSuggestions(string partialCommand, out int index)
        {
            index = 0;
            for (int i = 0; i < Components.Length; i++)
            {
                if (index >= partialCommand.Length)
                {
                    if (partialCommand.EndsWith(" ") || index == 0)
                    {
                        return Components[i].GetSuggestions(partialCommand.Substring(index));
                    }
                    return new string[0];
                }
                if (Components[i] is SubCommandComponent)
                {
                    return Components[i].GetSuggestions(partialCommand.Substring(index));
                }
                if (Components[i].ValidateInput(partialCommand.Substring(index), out int charactersValidated))
                {
                    index += charactersValidated;
                    if (index < partialCommand.Length)
                    {
                        if (partialCommand[index].Equals(' '))
                        {
                            index += 1; // Skip the space char
                        }
                    }
                }
                else
                {
                    // If the string we are looking for suggestions for is empty; we can assume that whatever we are looking for is an argument and not the component.
                    // The string provided for partialCommand will never be only spaces (i.e. "  ") since the Trim is done before getting here.
                    // Also, if the component fails the validation check but ends exactly where the input ends, there is a possibility that the
                    // component has more options and is waiting for a keyboard input. Example: partialCommand = "scoreboard players" (may end in a space " " or not).
                    // In the previous scenario, the suggestions are scoreboard command strings.
                    if (partialCommand.Length == 0 || index != partialCommand.Length || partialCommand.EndsWith(" "))
                    {
                        return Components[i].GetSuggestions(partialCommand.Substring(index));
                    }
                }
            }
            return new string[0];
        }

        /**
         * Returns true if the last component validation failed.
         * This will often mean a invalid input in one of the arguments.
         * 
         * NOTE: that if the last component is an optional component (for example an optional sub-command), there will be possible inputs that won't
         * fail the validation check, as those optional component suggestions are defined within its own class.
         * 
         * This means, there maybe cases where these component are never detected as invalid. (for example "gamemode harcore @p" will pass as valid)
         **/
        public bool CommandIsInvalidAtIndex(string input, out int index)
        {
            index = 0;
            for (int i = 0; i < Components.Length; i++)
            {
                if (Components[i].ValidateInput(input.Substring(index), out int charactersValidated))
                {
                    index += charactersValidated;
                    if (index < input.Length)
                    {
                        if (input[index].Equals(' ') &&
                            // If this component is not the last, move onto the next component.
                            (i != Components.Length - 1 || // or
                            Components.Last() is SubCommandComponent)) // If the component is the last one, but it is of type SubCommand, keep checking onto the next index char.
                        {
                            // Without this if else block, the last component validation normally succeeds
                            // because the validation is performed on the substring starting at the index of ' '. SO to avoid that, there has to be a check
                            // to see if this is the last character or not, to know if the ' ' matters or not.
                            if (index == input.Length - 1)
                            {
                                if (Components.Skip(i + 1).All(component => component is OptionalComponent))
                                {
                                    // Unless the remaining components are optional, then this can be valid.
                                    continue;
                                }
                            }
                            index++; // Skip the space char
                        }
                    }
                }
                else
                {
                    index += charactersValidated;
                    return true; // Command is invalid, component[i-1] is the last component that succeeded the input, component[i] had the last failure.
                }
            }
            return index != input.Length;
        }

        /**
         * Returns the last valid component that succeeded the validation, from the input of the .mcfunction file.
         * OR the next component to be added. That is after the last valid component succeeded, and there are no further inputs validated.
         **/
        public Component GetComponent(string input, out int startAtIndex, out List<Component> componentsAfter)
        {
            startAtIndex = 0;
            int lastCharactersValidated = 0;
            for (int i = 0; i < Components.Length; i++)
            {
                if (Components[i] is SubCommandComponent)
                {
                    int copy_startAtIndex = startAtIndex;
                    var matchingSubCommands = CommandStructure.CommandLists[((SubCommandComponent)Components[i]).CommandSetName]
                        .Select(command =>
                        {
                            int charactersCommandValidated = 0;
                            Component subCommand = command.GetComponent(input.Substring(copy_startAtIndex), out int subCommandStartAtIndex, out List<Component> subCommandComponentsAfter);
                            subCommand?.ValidateInput(input.Substring(copy_startAtIndex + subCommandStartAtIndex), out charactersCommandValidated);
                            return new Tuple<List<Component>, int>(subCommandComponentsAfter, subCommandStartAtIndex + charactersCommandValidated);
                        })
                        .ToList();
                    int maxCharactersValidated = matchingSubCommands.Max(tuple => tuple.Item2);
                    componentsAfter = matchingSubCommands.First(tuple => tuple.Item2 == maxCharactersValidated).Item1;
                    startAtIndex += maxCharactersValidated;
                    return Components[i]; // The subcommand must be composed of normal components, they have their own suggestions and so no more work is needed for this method if we let the next iteration take this branch.
                }
                if (Components[i].ValidateInput(input.Substring(startAtIndex), out int charactersValidated))
                {
                    startAtIndex += charactersValidated;
                    lastCharactersValidated = charactersValidated;
                    if (startAtIndex < input.Length)
                    {
                        if (input[startAtIndex].Equals(' ') &&
                            // If this component is not the last, move onto the next component.
                            (i != Components.Length - 1 || // or
                            Components.Last() is SubCommandComponent)) // If the component is the last one, but it is of type SubCommand, keep checking onto the next index char.
                        {
                            // Without this if else block, the last component validation normally succeeds
                            // because the validation is performed on the substring starting at the index of ' '. SO to avoid that, there has to be a check
                            // to see if this is the last character or not, to know if the ' ' matters or not.
                            if (startAtIndex == input.Length - 1)
                            {
                                if (Components.Skip(i + 1).All(component => component is OptionalComponent))
                                {
                                    // Unless the remaining components are optional, then no need to subtract a space and this is still valid. (i.e. Scoreboard has optional component addCriteria like "scoreboard players ")
                                    continue;
                                }
                            }
                            startAtIndex++; // Skip the space char
                            lastCharactersValidated++;
                        }
                    }
                }
                else
                {
                    startAtIndex -= lastCharactersValidated;
                    componentsAfter = Components.Skip(i - 1).ToList();
                    if (i != 0)
                    {
                        return Components[i - 1];
                    }
                    else
                    {
                        return null;
                    }
                }
            }
            componentsAfter = new List<Component>();
            return null;
        }

    }
}
