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
    }
}
