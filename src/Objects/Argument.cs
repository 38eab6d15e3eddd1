namespace MAP.Objects
{
    public abstract class Argument : Component
    {
        public readonly string Name;

        public Argument(string name)
        {
            Name = name;
        }

        public override string DebugString
        {
            get { return "<" + Name + ">"; }
        }

        /** Returns the index of the bracket that closes the one the input starts with, counting the brackets nested in it, or -1. */
        protected static int IndexOfClosingBracket(string input)
        {
            char open = input[0], close = open == '[' ? ']' : '}';
            int depth = 0;
            for (int i = 0; i < input.Length; i++)
            {
                if (input[i] == open) depth++;
                else if (input[i] == close && --depth == 0) return i;
            }
            return -1;
        }
    }
}
