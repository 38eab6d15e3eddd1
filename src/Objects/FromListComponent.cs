using System.Linq;

namespace MAP.Objects
{
    public class FromListComponent : Argument
    {
        private readonly string[] ListNames;
        private readonly bool isDynamic;

        public FromListComponent(string name, bool isDynamic, params string[] listNames) : base(name)
        {
            this.ListNames = listNames;
            this.isDynamic = isDynamic;
        }

        public override string DebugString
        {
            get { return "<" + Name + " (LIST " + string.Join(" | ", ListNames) + ")>"; }
        }

        public override string[] GetSuggestions(string input)
        {
            return ListNames
                .SelectMany(listName => CommandStructure.Lists[listName])
                .Select(option =>
                {
                    int fromIndex = input.Length <= option.Length ? option.IndexOf(".", input.Length) : -1;
                    int sliceIndex = input.Length <= option.Length ? option.IndexOf(":", input.Length) : -1;
                    if (fromIndex != -1)
                    {
                        if (sliceIndex == -1 || fromIndex < sliceIndex)
                        {
                            return option.Substring(0, fromIndex + 1); // For example "execute facing entity this."
                        }
                    }
                    if (sliceIndex != -1)
                    {
                        if (fromIndex == -1 || sliceIndex < fromIndex)
                        {
                            return option.Substring(0, sliceIndex + 1); // For example "advancement grant @p through."
                        }
                    }
                    return option;
                })
                .Distinct() // Required because the previous select will cause duplicates. This is a better approach than doing a .select projection that 
                .ToArray(); // returns tuple(roundSuggestion, fullSuggestion), and then do a where(tuple => !round1.contains(round2)), because contains between tuple lists is hell.
        }

        public override bool ValidateInput(string input, out int charactersValidated)
        {
            input = input.IndexOf(' ') == -1 ? input : input.Substring(0, input.IndexOf(' '));
            bool isValid = isDynamic || ListNames.SelectMany(listName => CommandStructure.Lists[listName]).Contains(input);
            charactersValidated = isValid ? input.Length : 0;
            return isValid;
        }
    }
}
