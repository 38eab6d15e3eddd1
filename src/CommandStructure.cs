/*
 * Defines the command grammar used for autocompletion and input checking, along with the shared
 * lookup data it reads. Init must run before anything else. It rebuilds Lists with empty or seeded
 * dynamic lists, merges in the static lists returned by Read.GetStaticLists, builds every root
 * command through FillAllCommands, and publishes the root and execute sets in CommandLists.
 * GetSuggestions and CommandIsInvalidAtIndex then query each Command separately and combine the
 * answers, keeping what came from the commands that got furthest into the input. All state is
 * static, so every caller sees the same lists and command sets.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using MAP.Configuration;
using MAP.Objects;

namespace MAP
{
    /// <summary>
    /// Static class containing entry points and helper methods for command generation, parsing and suggesting.
    /// </summary>
    public static class CommandStructure
    {
        /// <summary>
        /// Output dictionary. Accepts command set name as key.
        /// </summary>
        public static Dictionary<string, List<Command>> CommandLists = new Dictionary<string, List<Command>>();
        /// <summary>
        /// Optimal command storage for finding matching string patterns in large enumerations of commands.
        /// </summary>
        public static Dictionary<string, ICollection<string>> Lists;

        /// <summary>
        /// Data structure that can store every command of every command set.
        /// </summary>
        private static List<Command> AllCommands;

        /// <summary>
        /// Command set name string constants.
        /// </summary>
        public class CommandSet
        {
            /// <summary>
            /// The name of the collection of top level commands.
            /// </summary>
            public const string SINGLE_AND_MULTIPLAYER = "ROOT";
            /// <summary>
            /// The name of the collection of "execute" sub commands.
            /// </summary>
            public const string SUB_EXECUTE = "EXECUTE";
        }
        /// <summary>
        /// Static list name string constants. Content will not change before, during and after runtime.
        /// </summary>
        public class StaticList
        {
            /// <summary>
            /// In the code shown, these values are passed to FromLists in FillAllCommands as names
            /// of entries in Lists. Nothing here creates those keys. Init copies whatever keys
            /// Read.GetStaticLists returns, so a constant only finds a list when its exact string
            /// equals one of them. A value must also never equal a DynamicList value, because the
            /// copy uses Dictionary.Add, which throws ArgumentException on a key that
            /// ResetDynamicLists already created.
            /// </summary>
            public const string ADVANCEMENTS = "ADVANCEMENTS";
            public const string ATTRIBUTES = "ATTRIBUTES";
            public const string BIOMES = "BIOMES";
            /// <summary>
            /// The item and loot commands pick this list or ENTITY_SLOTS depending on whether the
            /// preceding literal is block or entity. In the from forms of item replace, the source
            /// slot follows the kind of the source rather than the kind of the target.
            /// </summary>
            public const string BLOCK_SLOTS = "BLOCK_SLOTS";

            public const string BOOLEAN_GAMERULES = "BOOLEAN_GAMERULES";
            public const string DATATYPES = "DATATYPES";
            public const string EFFECTS = "EFFECTS";
            public const string ENCHANTMENTS = "ENCHANTMENTS";
            public const string ENTITY_SLOTS = "ENTITY_SLOTS";
            public const string ENTITY_TYPES = "ENTITY_TYPES";

            public const string EXECUTE_ALIGN = "EXECUTE_ALIGN";
            public const string FEATURES = "FEATURES";

            public const string INTEGER_GAMERULES = "INTEGER_GAMERULES";
            public const string LOOT_TABLES = "LOOT_TABLES";

            public const string PARTICLE_NAMES = "PARTICLE_NAMES";
            public const string POIS = "POIS";

            public const string RECIPES = "RECIPES";

            /// <summary>
            /// Feeds the criteria argument of scoreboard objectives add. It is separate from
            /// DynamicList.CRITERIA, which FillAllCommands uses only for the optional criterion of
            /// advancement grant and revoke.
            /// </summary>
            public const string SCOREBOARD_CRITERIA = "SCOREBOARD_CRITERIA";
            public const string SCOREBOARD_SLOTS = "SCOREBOARD_SLOTS";
            public const string SOUNDS = "SOUNDS";
            public const string STRUCTURE_NAMES = "STRUCTURE_NAMES";
            /// <summary>
            /// Used by locate structure, where one FromLists component takes both STRUCTURE_NAMES
            /// and this list, so either a name or a tag can fill the argument. Place structure
            /// takes STRUCTURE_NAMES alone.
            /// </summary>
            public const string STRUCTURE_TAGS = "STRUCTURE_TAGS";
        }
        /// <summary>
        /// Dynamic list name string constants. Content will change at runtime.
        /// </summary>
        public class DynamicList
        {
            /// <summary>
            /// Each value here must have a matching entry in the initializer of ResetDynamicLists,
            /// because that is the only place these keys are created. FromLists components in
            /// FillAllCommands name them with isDynamic set to true. All ten constants currently
            /// have exactly one entry there. These entries are List&lt;string&gt; instances that
            /// start empty or with a few seeded values and can be added to later through Lists.
            /// </summary>
            public const string BOSSBAR_IDS = "BOSSBAR_IDS";
            public const string CRITERIA = "CRITERIA";
            public const string DATAPACK_NAMES = "DATAPACK_NAMES";
            public const string DIMENSIONS = "DIMENSIONS";
            public const string FUNCTION_NAMES = "FUNCTION_NAMES";
            public const string PREDICATE_NAMES = "PREDICATE_NAMES";
            public const string SCOREBOARD_NAMES = "SCOREBOARD_NAMES";
            public const string STORAGE_NAMES = "STORAGE_NAMES";
            public const string TAGS = "TAGS";
            public const string TEAM_NAMES = "TEAM_NAMES";
        }
        
        /// <summary>
        /// Generates all commands and stores them into the CommandLists output dictionary.
        /// </summary>
        public static void Init()
        {
            // Must come first, because it assigns a new dictionary to Lists; running it after the
            // loop below would drop every static list just added. The static lists are added with
            // Add, so a key from Read that repeats a dynamic key throws ArgumentException and
            // stops Init before any command is built.
            ResetDynamicLists();
            foreach (KeyValuePair<string, ICollection<string>> KVP in Read.GetStaticLists())
            {
                Lists.Add(KVP.Key, KVP.Value);
            }
            // Both ROOT and EXECUTE must be keys of this dictionary, since both are looked up with
            // the indexer below and a missing one throws KeyNotFoundException. Only the EXECUTE
            // set from here ends up in CommandLists; the ROOT entry stored there comes from
            // FillAllCommands instead.
            Dictionary<string, ICollection<Command>> CommandSets = Read.GetCommandSets();

            // Builds the hard-coded root commands into AllCommands. This has to happen before the
            // first CommandLists.Add below, which stores AllCommands itself and would otherwise
            // store null.
            FillAllCommands();

            bool[] resultArray = new bool[AllCommands.Count];
            for (int i = 0; i < AllCommands.Count && i < CommandSets[CommandSet.SINGLE_AND_MULTIPLAYER].Count; i++)
            {
                resultArray[i] = AllCommands[i].DebugString.Equals(CommandSets[CommandSet.SINGLE_AND_MULTIPLAYER].ToList()[i].DebugString);
            }
            resultArray.All(h => { return h; });

            // Stores the same List instance as AllCommands, not a copy. A change made through
            // CommandLists[ROOT] is therefore also seen by CommandIsInvalidAtIndex and by
            // GetSuggestions when it uses its default set. CommandLists is created once with the
            // class and never cleared, so a second Init call throws ArgumentException here; Init
            // can therefore run only once per process.
            CommandLists.Add(CommandSet.SINGLE_AND_MULTIPLAYER, AllCommands);
            // ToList copies the collection from Read into a new list, so this entry does not
            // follow later changes to the dictionary returned by Read.GetCommandSets. The execute
            // root command only holds the name EXECUTE, which is why this set can be added after
            // FillAllCommands has run.
            CommandLists.Add(CommandSet.SUB_EXECUTE, CommandSets[CommandSet.SUB_EXECUTE].ToList());
        }
        /// <summary>
        /// Sets up the Lists Dictionary for first use. Key creation must match the content of DynamicList fields.
        /// </summary>
        private static void ResetDynamicLists()
        {
            // Replaces Lists with a new dictionary instead of clearing the old one, so code that
            // kept a reference to a previous inner list keeps the old contents. The collection
            // initializer calls Add for each pair, so writing one DynamicList key twice would
            // throw ArgumentException. Only DATAPACK_NAMES and DIMENSIONS start non-empty;
            // DIMENSIONS holds each of its three dimensions both with and without the minecraft:
            // prefix.
            Lists = new Dictionary<string, ICollection<string>>()
            {
                { DynamicList.BOSSBAR_IDS,       new List<string>() },
                { DynamicList.CRITERIA,          new List<string>() },
                { DynamicList.SCOREBOARD_NAMES,  new List<string>() },
                { DynamicList.STORAGE_NAMES,     new List<string>() },
                { DynamicList.TAGS,              new List<string>() },
                { DynamicList.TEAM_NAMES,        new List<string>() },
                { DynamicList.FUNCTION_NAMES,    new List<string>() },
                { DynamicList.DATAPACK_NAMES,    new List<string>(){ "vanilla" } },
                { DynamicList.DIMENSIONS,        new List<string>(){ "minecraft:overworld", "minecraft:the_end", "minecraft:the_nether", "overworld", "the_end", "the_nether" } },
                { DynamicList.PREDICATE_NAMES,   new List<string>() }
            };
        }
        /// <summary>
        /// Generates command tree and command suggestions from partially typed command. Checks all commands.
        /// </summary>
        /// <param name="partialCommand">Full string that is going to be typed likely - will be parsed.</param>
        /// <returns>Array of commands this can be resolved into.</returns>
        public static string[] GetSuggestions(string partialCommand, List<Command> commands = null)
        {
            // With no set given, the search covers all root commands; passing another list, such
            // as the EXECUTE entry of CommandLists, restricts it. Init must have run first, or
            // AllCommands is null and the Select below throws ArgumentNullException.
            if (commands == null)
                commands = AllCommands;

            // Item1 is Array of suggestions, Item2 was the component index
            var suggestions = commands.Select(componentList =>
            {
                // Each Command reports its own suggestions and, through the out parameter, how far
                // into partialCommand it matched. The pair is kept together so both values can be
                // filtered jointly below.
                int IndexValid;
                return new Tuple<string[], int>(componentList.GetSuggestions(partialCommand, out IndexValid), IndexValid);
            }).ToList();

            // The winning depth is the largest value any command reported, so suggestions from
            // commands that stopped earlier are dropped even when they are non-empty. Max throws
            // InvalidOperationException on an empty sequence, so an empty commands list is not a
            // valid argument. Example: if for "bossbar se" the bossbar entries reach 8, just after
            // "bossbar ", while every other command reports 0, maxIndex is 8.
            var maxIndex = suggestions.Max(tuple => tuple.Item2);

            // All commands that tie at maxIndex contribute. SelectMany flattens their arrays,
            // Distinct removes repeats that entries sharing a prefix can produce, and OrderBy
            // sorts with the default culture-aware string comparison.
            var furthestSuggestions = suggestions.Where(tuple => tuple.Item2 == maxIndex).SelectMany(tuple => tuple.Item1).Distinct().OrderBy(suggestion => suggestion).ToArray();
            // The code treats the reported index as a character offset into partialCommand, so the
            // text after it is the word being typed. A suggestion survives if it contains that
            // text anywhere, not only at its start: with the tail "e", "get", "remove" and "set"
            // all survive. Substring throws ArgumentOutOfRangeException if the index exceeds the
            // input length. When the index equals the length, the tail is empty, every suggestion
            // contains it, and the result equals furthestSuggestions.
            var matchingSuggestions = furthestSuggestions.Where(suggestion => suggestion.Contains(partialCommand.Substring(maxIndex))).OrderBy(suggestion => suggestion).ToArray();
            // Falling back to the unfiltered list means a typo in the current word still yields
            // the options valid at that point. The result is empty only when no command at
            // maxIndex offered anything.
            if (!matchingSuggestions.Any())
                return furthestSuggestions;
            else
                return matchingSuggestions;
        }

        /// <summary>
        /// Generates command from partial suggestion check index. Check all commands.
        /// </summary>
        /// <param name="input">Full string that is going to be typed likely - will be parsed.</param>
        /// <returns>Int index of string that won't make sense for user to continue writing from</returns>
        public static int CommandIsInvalidAtIndex(string input)
        {
            // The result is -1 as soon as one command reports the input as not invalid; Any stops
            // at that command, so the rest are not evaluated. Init must have run first, or
            // AllCommands is null and Any throws ArgumentNullException.
            if (AllCommands.Any(commandList => !commandList.CommandIsInvalidAtIndex(input, out _)))
                return -1;

            // Reached only when every command rejects the input, so each command is asked again
            // for its stop index and the furthest one wins. Example: if entries starting with
            // bossbar stop at 8 on "bossbar lst" and all others stop at 0, the result is 8. When
            // AllCommands is empty, Any is false, so control arrives here and Max throws
            // InvalidOperationException.
            return AllCommands.Max(commandList =>
            {
                commandList.CommandIsInvalidAtIndex(input, out var stop);
                return stop;
            });
        }

        /// <summary>
        /// Generates all commands and stores them into AllCommands.
        /// </summary>
        private static void FillAllCommands()
        {
            // Commands are collected in a local list and published to AllCommands only at the end,
            // so an exception from any constructor leaves the previous AllCommands in place. Every
            // sentence form is its own flat Command rather than a branch in a tree, so shared
            // prefixes such as advancement grant are repeated. Entry order does not change what
            // the query methods return, since GetSuggestions sorts and CommandIsInvalidAtIndex
            // uses Any and Max.
            var commandList = new List<Command>();
            // A Choice lets one entry cover several interchangeable words, here grant and revoke.
            // The same device is used later as the first component to cover aliases such as
            // experience and xp.
            commandList.Add(_Command(Literal("advancement"), Choice(new string[] { "grant", "revoke" }), PlayersSelector("targets"), Literal("everything")));
            // Throughout this method, the FromLists flag is true exactly when the list names come
            // from DynamicList and false when they come from StaticList; new entries should keep
            // that pairing. The trailing Optional makes the command complete with or without a
            // criterion after the advancement.
            commandList.Add(_Command(Literal("advancement"), Choice(new string[] { "grant", "revoke" }), PlayersSelector("targets"), Literal("only"), FromLists("advancement", false, new string[] { StaticList.ADVANCEMENTS }), Optional(FromLists("criterion", true, new string[] { DynamicList.CRITERIA }))));
            commandList.Add(_Command(Literal("advancement"), Choice(new string[] { "grant", "revoke" }), PlayersSelector("targets"), Choice(new string[] { "from", "through", "until" }), FromLists("advancement", false, new string[] { StaticList.ADVANCEMENTS })));

            // The seven attribute forms all start with one EntitySelector and a static attribute
            // name, and differ only in the literal path after it. The trailing optional scale
            // makes the get forms complete with or without it.
            commandList.Add(_Command(Literal("attribute"), EntitySelector("target"), FromLists("attribute", false, new string[] { StaticList.ATTRIBUTES }), Literal("get"), Optional(Double("scale"))));
            commandList.Add(_Command(Literal("attribute"), EntitySelector("target"), FromLists("attribute", false, new string[] { StaticList.ATTRIBUTES }), Literal("base"), Literal("get"), Optional(Double("scale"))));
            commandList.Add(_Command(Literal("attribute"), EntitySelector("target"), FromLists("attribute", false, new string[] { StaticList.ATTRIBUTES }), Literal("base"), Literal("set"), Double("value")));
            // Modifier add takes its four arguments in fixed order, all required: UUID, name,
            // amount, and a Choice of add, multiply or multiply_base.
            commandList.Add(_Command(Literal("attribute"), EntitySelector("target"), FromLists("attribute", false, new string[] { StaticList.ATTRIBUTES }), Literal("modifier"), Literal("add"), Uuid("uuid"), String("name"), Double("value"), Choice(new string[] { "add", "multiply", "multiply_base" })));
            commandList.Add(_Command(Literal("attribute"), EntitySelector("target"), FromLists("attribute", false, new string[] { StaticList.ATTRIBUTES }), Literal("modifier"), Literal("remove"), Uuid("uuid")));
            commandList.Add(_Command(Literal("attribute"), EntitySelector("target"), FromLists("attribute", false, new string[] { StaticList.ATTRIBUTES }), Literal("modifier"), Literal("value"), Literal("get"), Uuid("uuid"), Optional(Double("scale"))));

            // Every bossbar form after the subcommand takes its id from the dynamic BOSSBAR_IDS
            // list, including add, which names a new bar. That list starts empty, as
            // ResetDynamicLists shows.
            commandList.Add(_Command(Literal("bossbar"), Literal("add"), FromLists("id", true, new string[] { DynamicList.BOSSBAR_IDS }), String("name")));
            commandList.Add(_Command(Literal("bossbar"), Literal("get"), FromLists("id", true, new string[] { DynamicList.BOSSBAR_IDS }), Choice(new string[] { "max", "players", "value", "visible" })));
            commandList.Add(_Command(Literal("bossbar"), Literal("list")));
            commandList.Add(_Command(Literal("bossbar"), Literal("remove"), FromLists("id", true, new string[] { DynamicList.BOSSBAR_IDS })));
            // The seven set forms share their first four components and differ only in the
            // property literal and the type of the value that follows it.
            commandList.Add(_Command(Literal("bossbar"), Literal("set"), FromLists("id", true, new string[] { DynamicList.BOSSBAR_IDS }), Literal("color"), Choice(new string[] { "blue", "green", "pink", "purple", "red", "white", "yellow" })));
            commandList.Add(_Command(Literal("bossbar"), Literal("set"), FromLists("id", true, new string[] { DynamicList.BOSSBAR_IDS }), Literal("max"), Integer("max")));
            commandList.Add(_Command(Literal("bossbar"), Literal("set"), FromLists("id", true, new string[] { DynamicList.BOSSBAR_IDS }), Literal("name"), String("name")));
            // Here the targets are optional, while the other set forms require their value
            // argument.
            commandList.Add(_Command(Literal("bossbar"), Literal("set"), FromLists("id", true, new string[] { DynamicList.BOSSBAR_IDS }), Literal("players"), Optional(PlayersSelector("targets"))));
            commandList.Add(_Command(Literal("bossbar"), Literal("set"), FromLists("id", true, new string[] { DynamicList.BOSSBAR_IDS }), Literal("style"), Choice(new string[] { "notched_6", "notched_10", "notched_12", "notched_20", "progress" })));
            commandList.Add(_Command(Literal("bossbar"), Literal("set"), FromLists("id", true, new string[] { DynamicList.BOSSBAR_IDS }), Literal("value"), Integer("value")));
            commandList.Add(_Command(Literal("bossbar"), Literal("set"), FromLists("id", true, new string[] { DynamicList.BOSSBAR_IDS }), Literal("visible"), Boolean("visible")));

            // All three arguments are optional, so the bare word clear is a complete command.
            commandList.Add(_Command(Literal("clear"), Optional(PlayersSelector("targets")), Optional(ItemPredicate("item")), Optional(Integer("maxCount"))));

            // Two optional choices follow the three coordinate triples, a mask mode first and then
            // a clone mode. The filtered form is a separate entry because it needs a required
            // block predicate in the mask position.
            commandList.Add(_Command(Literal("clone"), Integer3("begin"), Integer3("end"), Integer3("destination"), Optional(Choice(new string[] { "replace", "masked" })), Optional(Choice(new string[] { "force", "move", "normal" }))));
            commandList.Add(_Command(Literal("clone"), Integer3("begin"), Integer3("end"), Integer3("destination"), Literal("filtered"), BlockPredicate("filter"), Optional(Choice(new string[] { "force", "move", "normal" }))));

            // Each data subcommand is written out once per target kind. Block takes an integer
            // position, entity takes an entity selector, and storage takes a name from the dynamic
            // STORAGE_NAMES list.
            commandList.Add(_Command(Literal("data"), Literal("get"), Literal("block"), Integer3("targetPos"), Optional(NbtPath("path")), Optional(Double("scale"))));
            commandList.Add(_Command(Literal("data"), Literal("get"), Literal("entity"), EntitySelector("target"), Optional(NbtPath("path")), Optional(Double("scale"))));
            commandList.Add(_Command(Literal("data"), Literal("get"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("path")), Optional(Double("scale"))));

            commandList.Add(_Command(Literal("data"), Literal("merge"), Literal("block"), Integer3("targetPos"), NbtCompound("nbt")));
            commandList.Add(_Command(Literal("data"), Literal("merge"), Literal("entity"), EntitySelector("target"), NbtCompound("nbt")));
            commandList.Add(_Command(Literal("data"), Literal("merge"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtCompound("nbt")));

            // The modify forms are the full product of three targets, five operations (append,
            // insert, merge, prepend and set) and four sources (block, entity or storage through
            // from, or an inline value). That gives sixty entries in five blocks of twelve, so a
            // change to one form normally has to be repeated across its siblings.
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("append"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("append"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("append"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            // The value source takes an NBT compound directly instead of a from clause, and unlike
            // the from sources it has no optional path after it.
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("append"), Literal("value"), NbtCompound("value")));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("append"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("append"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("append"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("append"), Literal("value"), NbtCompound("value")));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("append"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("append"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("append"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("append"), Literal("value"), NbtCompound("value")));

            // Insert is the only operation with an extra argument: the Integer index, placed
            // between the operation literal and the source.
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("value"), NbtCompound("value")));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("value"), NbtCompound("value")));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("insert"), Integer("index"), Literal("value"), NbtCompound("value")));

            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("merge"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("merge"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("merge"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("merge"), Literal("value"), NbtCompound("value")));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("merge"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("merge"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("merge"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("merge"), Literal("value"), NbtCompound("value")));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("merge"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("merge"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("merge"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("merge"), Literal("value"), NbtCompound("value")));

            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("prepend"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("prepend"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("prepend"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("prepend"), Literal("value"), NbtCompound("value")));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("prepend"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("prepend"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("prepend"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("prepend"), Literal("value"), NbtCompound("value")));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("prepend"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("prepend"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("prepend"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("prepend"), Literal("value"), NbtCompound("value")));

            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("set"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("set"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("set"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("block"), Integer3("targetPos"), NbtPath("targetPath"), Literal("set"), Literal("value"), NbtCompound("value")));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("set"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("set"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("set"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("entity"), EntitySelector("target"), NbtPath("targetPath"), Literal("set"), Literal("value"), NbtCompound("value")));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("set"), Literal("from"), Literal("block"), Integer3("sourcePos"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("set"), Literal("from"), Literal("entity"), EntitySelector("source"), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("set"), Literal("from"), Literal("storage"), FromLists("source", true, new string[] { DynamicList.STORAGE_NAMES }), Optional(NbtPath("sourcePath"))));
            commandList.Add(_Command(Literal("data"), Literal("modify"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("targetPath"), Literal("set"), Literal("value"), NbtCompound("value")));

            // Remove requires the NBT path, while the get forms above leave it optional.
            commandList.Add(_Command(Literal("data"), Literal("remove"), Literal("block"), Integer3("targetPos"), NbtPath("path")));
            commandList.Add(_Command(Literal("data"), Literal("remove"), Literal("entity"), EntitySelector("target"), NbtPath("path")));
            commandList.Add(_Command(Literal("data"), Literal("remove"), Literal("storage"), FromLists("target", true, new string[] { DynamicList.STORAGE_NAMES }), NbtPath("path")));

            // DATAPACK_NAMES is seeded with vanilla in ResetDynamicLists, so these name arguments
            // have one entry to draw on before anything else is added to that list.
            commandList.Add(_Command(Literal("datapack"), Literal("disable"), FromLists("name", true, new string[] { DynamicList.DATAPACK_NAMES })));
            commandList.Add(_Command(Literal("datapack"), Literal("enable"), FromLists("name", true, new string[] { DynamicList.DATAPACK_NAMES }), Optional(Choice(new string[] { "first", "last" }))));
            // This second enable form ends with a further pack name, taken from the same dynamic
            // list, after the optional after or before choice.
            commandList.Add(_Command(Literal("datapack"), Literal("enable"), FromLists("name", true, new string[] { DynamicList.DATAPACK_NAMES }), Optional(Choice(new string[] { "after", "before" })), FromLists("existing", true, new string[] { DynamicList.DATAPACK_NAMES })));
            commandList.Add(_Command(Literal("datapack"), Literal("list"), Optional(Choice(new string[] { "available", "enabled" }))));

            // Start and stop share one entry through Choice, while debug function needs its own
            // entry because it takes a function name from FUNCTION_NAMES.
            commandList.Add(_Command(Literal("debug"), Choice(new string[] { "start", "stop" })));
            commandList.Add(_Command(Literal("debug"), Literal("function"), FromLists("name", true, new string[] { DynamicList.FUNCTION_NAMES })));

            commandList.Add(_Command(Literal("defaultgamemode"), Choice(new string[] { "adventure", "creative", "spectator", "survival" })));

            // The difficulty value is optional, so the bare command is complete. Defaultgamemode
            // above requires its mode.
            commandList.Add(_Command(Literal("difficulty"), Optional(Choice(new string[] { "easy", "hard", "normal", "peaceful" }))));

            // Clear has both of its arguments optional. Give requires targets and an effect, and
            // makes only the two trailing numbers and the particle flag optional.
            commandList.Add(_Command(Literal("effect"), Literal("clear"), Optional(EntitiesSelector("targets")), Optional(FromLists("effect", false, new string[] { StaticList.EFFECTS }))));
            commandList.Add(_Command(Literal("effect"), Literal("give"), EntitiesSelector("targets"), FromLists("effect", false, new string[] { StaticList.EFFECTS }), Optional(Integer("seconds")), Optional(Integer("amplifier")), Optional(Boolean("hideParticles"))));

            commandList.Add(_Command(Literal("enchant"), EntitiesSelector("targets"), FromLists("enchantment", false, new string[] { StaticList.ENCHANTMENTS }), Optional(Integer("level"))));

            // The only root entry built with AnyCommand, and the component is given only the set
            // name EXECUTE. Init adds that set to CommandLists after FillAllCommands returns, so
            // the set does not need to exist while this list is built.
            commandList.Add(_Command(Literal("execute"), AnyCommand(CommandSet.SUB_EXECUTE)));

            // Aliases are written as a Choice in the first position instead of as duplicate
            // entries, so experience and xp share both forms.
            commandList.Add(_Command(Choice(new string[] { "experience", "xp" }), Choice(new string[] { "add", "set" }), PlayersSelector("targets"), Integer("amount"), Optional(Choice(new string[] { "levels", "points" }))));
            // Query uses PlayerSelector, the single-player form, while add and set accept several
            // players.
            commandList.Add(_Command(Choice(new string[] { "experience", "xp" }), Literal("query"), PlayerSelector("target"), Choice(new string[] { "levels", "points" })));

            // Both fill entries accept the word replace after the block: the first as one of five
            // optional modes, the second as a literal followed by an optional filter predicate.
            commandList.Add(_Command(Literal("fill"), Integer3("from"), Integer3("to"), BlockPredicate("block"), Optional(Choice(new string[] { "destroy", "hollow", "keep", "outline", "replace" }))));
            commandList.Add(_Command(Literal("fill"), Integer3("from"), Integer3("to"), BlockPredicate("block"), Literal("replace"), Optional(BlockPredicate("filter"))));

            // Add and remove share this coordinate form through Choice. Remove all is a separate
            // entry, so after forceload remove the grammar allows either a position or the literal
            // all.
            commandList.Add(_Command(Literal("forceload"), Choice(new string[] { "add", "remove" }), Integer2("from"), Optional(Integer2("to"))));
            commandList.Add(_Command(Literal("forceload"), Literal("remove"), Literal("all")));
            commandList.Add(_Command(Literal("forceload"), Literal("query"), Optional(Integer2("pos"))));

            commandList.Add(_Command(Literal("function"), FromLists("name", true, new string[] { DynamicList.FUNCTION_NAMES })));

            commandList.Add(_Command(Literal("gamemode"), Choice(new string[] { "adventure", "creative", "spectator", "survival" }), Optional(PlayersSelector("targets"))));

            // The two gamerule entries split rule names by value type. A name from
            // BOOLEAN_GAMERULES is followed by an optional Boolean, and a name from
            // INTEGER_GAMERULES by an optional Integer.
            commandList.Add(_Command(Literal("gamerule"), FromLists("ruleName", false, new string[] { StaticList.BOOLEAN_GAMERULES }), Optional(Boolean("value"))));
            commandList.Add(_Command(Literal("gamerule"), FromLists("ruleName", false, new string[] { StaticList.INTEGER_GAMERULES }), Optional(Integer("value"))));

            commandList.Add(_Command(Literal("give"), PlayersSelector("targets"), ItemPredicate("item"), Optional(Integer("count"))));

            // Slot lists follow the target kind: block positions use BLOCK_SLOTS and entity
            // selectors use ENTITY_SLOTS. The modifier is a free String argument.
            commandList.Add(_Command(Literal("item"), Literal("modify"), Literal("block"), Integer3("pos"), FromLists("slot", false, new string[] { StaticList.BLOCK_SLOTS }), String("modifier")));
            commandList.Add(_Command(Literal("item"), Literal("modify"), Literal("entity"), EntitiesSelector("targets"), FromLists("slot", false, new string[] { StaticList.ENTITY_SLOTS }), String("modifier")));

            commandList.Add(_Command(Literal("item"), Literal("replace"), Literal("block"), Integer3("pos"), FromLists("slot", false, new string[] { StaticList.BLOCK_SLOTS }), Literal("with"), ItemPredicate("item"), Optional(Integer("count"))));
            commandList.Add(_Command(Literal("item"), Literal("replace"), Literal("entity"), EntitiesSelector("targets"), FromLists("slot", false, new string[] { StaticList.ENTITY_SLOTS }), Literal("with"), ItemPredicate("item"), Optional(Integer("count"))));

            // In the from forms, sourceSlot follows the source kind rather than the target kind,
            // so a block target copying from an entity reads ENTITY_SLOTS for the source slot.
            // These four entries cover each pairing of block or entity target with block or entity
            // source.
            commandList.Add(_Command(Literal("item"), Literal("replace"), Literal("block"), Integer3("pos"), FromLists("slot", false, new string[] { StaticList.BLOCK_SLOTS }), Literal("from"), Literal("block"), Integer3("sourcePos"), FromLists("sourceSlot", false, new string[] { StaticList.BLOCK_SLOTS }), Optional(String("modifier"))));
            commandList.Add(_Command(Literal("item"), Literal("replace"), Literal("block"), Integer3("pos"), FromLists("slot", false, new string[] { StaticList.BLOCK_SLOTS }), Literal("from"), Literal("entity"), EntitySelector("sourceTarget"), FromLists("sourceSlot", false, new string[] { StaticList.ENTITY_SLOTS }), Optional(String("modifier"))));
            commandList.Add(_Command(Literal("item"), Literal("replace"), Literal("entity"), EntitiesSelector("targets"), FromLists("slot", false, new string[] { StaticList.ENTITY_SLOTS }), Literal("from"), Literal("block"), Integer3("sourcePos"), FromLists("sourceSlot", false, new string[] { StaticList.BLOCK_SLOTS }), Optional(String("modifier"))));
            commandList.Add(_Command(Literal("item"), Literal("replace"), Literal("entity"), EntitiesSelector("targets"), FromLists("slot", false, new string[] { StaticList.ENTITY_SLOTS }), Literal("from"), Literal("entity"), EntitySelector("sourceTarget"), FromLists("sourceSlot", false, new string[] { StaticList.ENTITY_SLOTS }), Optional(String("modifier"))));

            commandList.Add(_Command(Literal("jfr"), Choice(new string[] { "start", "stop" })));

            commandList.Add(_Command(Literal("kick"), PlayersSelector("targets"), Optional(String("reason"))));

            // The targets are optional, so the bare word kill is complete.
            commandList.Add(_Command(Literal("kill"), Optional(EntitiesSelector("targets"))));

            // List is written as two entries, the bare command and list uuids, rather than as one
            // entry with an optional literal.
            commandList.Add(_Command(Literal("list")));
            commandList.Add(_Command(Literal("list"), Literal("uuids")));

            commandList.Add(_Command(Literal("locate"), Literal("biome"), FromLists("biome", false, new string[] { StaticList.BIOMES })));
            // One FromLists component with two list names lets the structure argument come from
            // either the names list or the tags list.
            commandList.Add(_Command(Literal("locate"), Literal("structure"), FromLists("structure", false, new string[] { StaticList.STRUCTURE_NAMES, StaticList.STRUCTURE_TAGS })));
            commandList.Add(_Command(Literal("locate"), Literal("poi"), FromLists("poi", false, new string[] { StaticList.POIS })));

            // Loot is the product of five targets (give, insert, spawn, replace block and replace
            // entity) and four sources (fish, loot, kill and mine), thirty entries in all. Fish
            // and mine appear twice each: one form ends with an optional mainhand or offhand
            // choice, the other with an optional tool item predicate, because one trailing
            // optional can hold only one of them.
            commandList.Add(_Command(Literal("loot"), Literal("give"), PlayersSelector("players"), Literal("fish"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES }), Integer3("pos"), Optional(Choice(new string[] { "mainhand", "offhand" }))));
            commandList.Add(_Command(Literal("loot"), Literal("give"), PlayersSelector("players"), Literal("fish"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES }), Integer3("pos"), Optional(ItemPredicate("tool"))));
            commandList.Add(_Command(Literal("loot"), Literal("give"), PlayersSelector("players"), Literal("loot"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES })));
            commandList.Add(_Command(Literal("loot"), Literal("give"), PlayersSelector("players"), Literal("kill"), EntitySelector("target")));
            commandList.Add(_Command(Literal("loot"), Literal("give"), PlayersSelector("players"), Literal("mine"), Integer3("pos"), Optional(Choice(new string[] { "mainhand", "offhand" }))));
            commandList.Add(_Command(Literal("loot"), Literal("give"), PlayersSelector("players"), Literal("mine"), Integer3("pos"), Optional(ItemPredicate("tool"))));
            commandList.Add(_Command(Literal("loot"), Literal("insert"), Integer3("targetPos"), Literal("fish"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES }), Integer3("pos"), Optional(Choice(new string[] { "mainhand", "offhand" }))));
            commandList.Add(_Command(Literal("loot"), Literal("insert"), Integer3("targetPos"), Literal("fish"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES }), Integer3("pos"), Optional(ItemPredicate("tool"))));
            commandList.Add(_Command(Literal("loot"), Literal("insert"), Integer3("targetPos"), Literal("loot"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES })));
            commandList.Add(_Command(Literal("loot"), Literal("insert"), Integer3("targetPos"), Literal("kill"), EntitySelector("target")));
            commandList.Add(_Command(Literal("loot"), Literal("insert"), Integer3("targetPos"), Literal("mine"), Integer3("pos"), Optional(Choice(new string[] { "mainhand", "offhand" }))));
            commandList.Add(_Command(Literal("loot"), Literal("insert"), Integer3("targetPos"), Literal("mine"), Integer3("pos"), Optional(ItemPredicate("tool"))));
            // Spawn takes a Float3 position, whereas insert and the fish and mine sources take
            // Integer3 block positions.
            commandList.Add(_Command(Literal("loot"), Literal("spawn"), Float3("targetPos"), Literal("fish"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES }), Integer3("pos"), Optional(Choice(new string[] { "mainhand", "offhand" }))));
            commandList.Add(_Command(Literal("loot"), Literal("spawn"), Float3("targetPos"), Literal("fish"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES }), Integer3("pos"), Optional(ItemPredicate("tool"))));
            commandList.Add(_Command(Literal("loot"), Literal("spawn"), Float3("targetPos"), Literal("loot"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES })));
            commandList.Add(_Command(Literal("loot"), Literal("spawn"), Float3("targetPos"), Literal("kill"), EntitySelector("target")));
            commandList.Add(_Command(Literal("loot"), Literal("spawn"), Float3("targetPos"), Literal("mine"), Integer3("pos"), Optional(Choice(new string[] { "mainhand", "offhand" }))));
            commandList.Add(_Command(Literal("loot"), Literal("spawn"), Float3("targetPos"), Literal("mine"), Integer3("pos"), Optional(ItemPredicate("tool"))));
            // Replace adds a slot after the target, from BLOCK_SLOTS for block targets and from
            // ENTITY_SLOTS for entity targets, before the same six source forms.
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("block"), Integer3("targetPos"), FromLists("slot", false, new string[] { StaticList.BLOCK_SLOTS }), Literal("fish"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES }), Integer3("pos"), Optional(Choice(new string[] { "mainhand", "offhand" }))));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("block"), Integer3("targetPos"), FromLists("slot", false, new string[] { StaticList.BLOCK_SLOTS }), Literal("fish"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES }), Integer3("pos"), Optional(ItemPredicate("tool"))));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("block"), Integer3("targetPos"), FromLists("slot", false, new string[] { StaticList.BLOCK_SLOTS }), Literal("loot"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES })));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("block"), Integer3("targetPos"), FromLists("slot", false, new string[] { StaticList.BLOCK_SLOTS }), Literal("kill"), EntitySelector("target")));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("block"), Integer3("targetPos"), FromLists("slot", false, new string[] { StaticList.BLOCK_SLOTS }), Literal("mine"), Integer3("pos"), Optional(Choice(new string[] { "mainhand", "offhand" }))));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("block"), Integer3("targetPos"), FromLists("slot", false, new string[] { StaticList.BLOCK_SLOTS }), Literal("mine"), Integer3("pos"), Optional(ItemPredicate("tool"))));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("entity"), EntitiesSelector("entities"), FromLists("slot", false, new string[] { StaticList.ENTITY_SLOTS }), Literal("fish"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES }), Integer3("pos"), Optional(Choice(new string[] { "mainhand", "offhand" }))));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("entity"), EntitiesSelector("entities"), FromLists("slot", false, new string[] { StaticList.ENTITY_SLOTS }), Literal("fish"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES }), Integer3("pos"), Optional(ItemPredicate("tool"))));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("entity"), EntitiesSelector("entities"), FromLists("slot", false, new string[] { StaticList.ENTITY_SLOTS }), Literal("loot"), FromLists("loot_table", false, new string[] { StaticList.LOOT_TABLES })));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("entity"), EntitiesSelector("entities"), FromLists("slot", false, new string[] { StaticList.ENTITY_SLOTS }), Literal("kill"), EntitySelector("target")));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("entity"), EntitiesSelector("entities"), FromLists("slot", false, new string[] { StaticList.ENTITY_SLOTS }), Literal("mine"), Integer3("pos"), Optional(Choice(new string[] { "mainhand", "offhand" }))));
            commandList.Add(_Command(Literal("loot"), Literal("replace"), Literal("entity"), EntitiesSelector("entities"), FromLists("slot", false, new string[] { StaticList.ENTITY_SLOTS }), Literal("mine"), Integer3("pos"), Optional(ItemPredicate("tool"))));

            commandList.Add(_Command(Literal("me"), String("action")));
            // The aliases msg, tell and w share one entry through a Choice in the first position,
            // and the message is a single String argument.
            commandList.Add(_Command(Choice(new string[] { "msg", "tell", "w" }), PlayersSelector("targets"), String("message")));

            // The generic particle entries take any name from PARTICLE_NAMES. The short form ends
            // with an optional position, while the long form adds delta, speed, count, an optional
            // mode and optional viewers.
            commandList.Add(_Command(Literal("particle"), FromLists("name", false, new string[] { StaticList.PARTICLE_NAMES }), Optional(Float3("pos"))));
            commandList.Add(_Command(Literal("particle"), FromLists("name", false, new string[] { StaticList.PARTICLE_NAMES }), Float3("pos"), Float3("delta"), Float("speed"), Integer("count"), Optional(Choice(new string[] { "force", "normal" })), Optional(PlayersSelector("viewers"))));
            // Particles with their own parameters get dedicated pairs of entries, short and long
            // like the generic ones, for seven kinds in all. Each Choice lists both the plain id
            // and its minecraft: form, and the particle-specific arguments come before the shared
            // position.
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "block", "block_marker", "falling_dust", "minecraft:block", "minecraft:block_marker", "minecraft:falling_dust" }), BlockPredicate("block"), Optional(Float3("pos"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "block", "block_marker", "falling_dust", "minecraft:block", "minecraft:block_marker", "minecraft:falling_dust" }), BlockPredicate("block"), Float3("pos"), Float3("delta"), Float("speed"), Integer("count"), Optional(Choice(new string[] { "force", "normal" })), Optional(PlayersSelector("viewers"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "item", "minecraft:item" }), ItemPredicate("item"), Optional(Float3("pos"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "item", "minecraft:item" }), ItemPredicate("item"), Float3("pos"), Float3("delta"), Float("speed"), Integer("count"), Optional(Choice(new string[] { "force", "normal" })), Optional(PlayersSelector("viewers"))));
            // Dust takes a Float3 colour and a Float size. Dust_color_transition below inserts a
            // second colour after the size.
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "dust", "minecraft:dust" }), Float3("colorRGB"), Float("size"), Optional(Float3("pos"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "dust", "minecraft:dust" }), Float3("colorRGB"), Float("size"), Float3("pos"), Float3("delta"), Float("speed"), Integer("count"), Optional(Choice(new string[] { "force", "normal" })), Optional(PlayersSelector("viewers"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "dust_color_transition", "minecraft:dust_color_transition" }), Float3("fromColorRGB"), Float("size"), Float3("toColorRGB"), Optional(Float3("pos"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "dust_color_transition", "minecraft:dust_color_transition" }), Float3("fromColorRGB"), Float("size"), Float3("toColorRGB"), Float3("pos"), Float3("delta"), Float("speed"), Integer("count"), Optional(Choice(new string[] { "force", "normal" })), Optional(PlayersSelector("viewers"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "sculk_charge", "minecraft:sculk_charge" }), Float("rotation"), Optional(Float3("pos"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "sculk_charge", "minecraft:sculk_charge" }), Float("rotation"), Float3("pos"), Float3("delta"), Float("speed"), Integer("count"), Optional(Choice(new string[] { "force", "normal" })), Optional(PlayersSelector("viewers"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "shriek", "minecraft:shriek" }), Integer("tickTimeBeforeAppearing"), Optional(Float3("pos"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "shriek", "minecraft:shriek" }), Integer("tickTimeBeforeAppearing"), Float3("pos"), Float3("delta"), Float("speed"), Integer("count"), Optional(Choice(new string[] { "force", "normal" })), Optional(PlayersSelector("viewers"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "vibration", "minecraft:vibration" }), Float3("destination"), Integer("time"), Optional(Float3("pos"))));
            commandList.Add(_Command(Literal("particle"), Choice(new string[] { "vibration", "minecraft:vibration" }), Float3("destination"), Integer("time"), Float3("pos"), Float3("delta"), Float("speed"), Integer("count"), Optional(Choice(new string[] { "force", "normal" })), Optional(PlayersSelector("viewers"))));

            // The four place forms differ after the second word. Feature and structure draw from
            // static lists, while the jigsaw pool, the jigsaw target and the template are free
            // String arguments.
            commandList.Add(_Command(Literal("place"), Literal("feature"), FromLists("feature", false, new string[] { StaticList.FEATURES }), Optional(Integer3("pos"))));
            commandList.Add(_Command(Literal("place"), Literal("jigsaw"), String("pool"), String("target"), Integer("max_depth"), Optional(Integer3("position"))));
            commandList.Add(_Command(Literal("place"), Literal("structure"), FromLists("structure", false, new string[] { StaticList.STRUCTURE_NAMES }), Optional(Integer3("pos"))));
            // Template has five optional trailing arguments in fixed order: position, rotation,
            // mirror, integrity and seed. The rotation choice includes the bare word 180 as a
            // string.
            commandList.Add(_Command(Literal("place"), Literal("template"), String("template"), Optional(Integer3("pos")), Optional(Choice(new string[] { "none", "clockwise_90", "counterclockwise_90", "180" })), Optional(Choice(new string[] { "none", "front_back", "left_right" })), Optional(Float("integrity")), Optional(Integer("seed"))));

            // The sound category is a fixed ten-word Choice, and position, volume, pitch and
            // minimum volume are all optional.
            commandList.Add(_Command(Literal("playsound"), FromLists("sound", false, new string[] { StaticList.SOUNDS }), Choice(new string[] { "ambient", "block", "hostile", "neutral", "player", "record", "master", "music", "voice", "weather" }), PlayersSelector("targets"), Optional(Float3("pos")), Optional(Float("volume")), Optional(Float("pitch")), Optional(Float("minVolume"))));

            // The wildcard * is a Literal in its own entry, separate from the entry that takes one
            // recipe name from RECIPES.
            commandList.Add(_Command(Literal("recipe"), Choice(new string[] { "give", "take" }), PlayersSelector("targets"), Literal("*")));
            commandList.Add(_Command(Literal("recipe"), Choice(new string[] { "give", "take" }), PlayersSelector("targets"), FromLists("recipe", false, new string[] { StaticList.RECIPES })));

            commandList.Add(_Command(Literal("reload")));

            commandList.Add(_Command(Literal("say"), String("message")));

            // Both schedule forms take the function from the dynamic FUNCTION_NAMES list. Only the
            // function form adds a time, parsed by TimeArgument, and an optional append or replace
            // mode.
            commandList.Add(_Command(Literal("schedule"), Literal("clear"), FromLists("function", true, new string[] { DynamicList.FUNCTION_NAMES })));
            commandList.Add(_Command(Literal("schedule"), Literal("function"), FromLists("function", true, new string[] { DynamicList.FUNCTION_NAMES }), TimeArgument("time"), Optional(Choice(new string[] { "append", "replace" }))));

            commandList.Add(_Command(Literal("scoreboard"), Literal("objectives"), Literal("list")));
            // The objective name comes from the dynamic SCOREBOARD_NAMES list and the criteria
            // from the static SCOREBOARD_CRITERIA list. The display name is optional JSON text.
            commandList.Add(_Command(Literal("scoreboard"), Literal("objectives"), Literal("add"), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES }), FromLists("criteria", false, new string[] { StaticList.SCOREBOARD_CRITERIA }), Optional(JsonText("displayName"))));
            commandList.Add(_Command(Literal("scoreboard"), Literal("objectives"), Literal("remove"), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES })));
            commandList.Add(_Command(Literal("scoreboard"), Literal("objectives"), Literal("setdisplay"), FromLists("slot", false, new string[] { StaticList.SCOREBOARD_SLOTS }), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES })));

            // The modify forms take an objective name and then one of two properties; rendertype
            // is limited to hearts or integer.
            commandList.Add(_Command(Literal("scoreboard"), Literal("objectives"), Literal("modify"), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES }), Literal("displayname"), JsonText("displayName")));
            commandList.Add(_Command(Literal("scoreboard"), Literal("objectives"), Literal("modify"), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES }), Literal("rendertype"), Choice(new string[] { "hearts", "integer" })));

            // ScoreHolderSelector and ScoreHoldersSelector both build a StringArgumentComponent,
            // so score holders are parsed like any String argument rather than by the entity
            // selector component used elsewhere. The singular and plural helpers build the same
            // component.
            commandList.Add(_Command(Literal("scoreboard"), Literal("players"), Literal("list"), Optional(ScoreHolderSelector("target"))));
            commandList.Add(_Command(Literal("scoreboard"), Literal("players"), Literal("get"), ScoreHolderSelector("target"), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES })));
            // Set, add and remove share the form holders, objective, Integer score through one
            // Choice.
            commandList.Add(_Command(Literal("scoreboard"), Literal("players"), Choice(new string[] { "set", "add", "remove" }), ScoreHoldersSelector("targets"), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES }), Integer("score")));
            commandList.Add(_Command(Literal("scoreboard"), Literal("players"), Literal("reset"), ScoreHoldersSelector("targets"), Optional(FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES }))));
            commandList.Add(_Command(Literal("scoreboard"), Literal("players"), Literal("enable"), ScoreHoldersSelector("targets"), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES })));
            // Operation takes two pairs of holders and objective around a Choice of nine operator
            // strings, including ><.
            commandList.Add(_Command(Literal("scoreboard"), Literal("players"), Literal("operation"), ScoreHoldersSelector("targets"), FromLists("targetObjective", true, new string[] { DynamicList.SCOREBOARD_NAMES }), Choice(new string[] { "=", "+=", "-=", "*=", "/=", "%=", "><", "<", ">" }), ScoreHoldersSelector("source"), FromLists("sourceObjective", true, new string[] { DynamicList.SCOREBOARD_NAMES })));

            commandList.Add(_Command(Literal("seed")));

            commandList.Add(_Command(Literal("setblock"), Integer3("pos"), BlockPredicate("block"), Optional(Choice(new string[] { "destroy", "keep", "replace" }))));

            // Position and angle are both optional, with FloatRotation for the angle, so
            // setworldspawn alone is complete.
            commandList.Add(_Command(Literal("setworldspawn"), Optional(Integer3("pos")), Optional(FloatRotation("angle"))));

            commandList.Add(_Command(Literal("spawnpoint"), Optional(PlayersSelector("targets")), Optional(Integer3("pos")), Optional(FloatRotation("angle"))));

            // Both arguments are optional: the first is a single entity, the second a single
            // player.
            commandList.Add(_Command(Literal("spectate"), Optional(EntitySelector("target")), Optional(PlayerSelector("player"))));

            // The under form inserts the literal under and an Integer maxHeight before
            // respectTeams; otherwise the two entries are identical.
            commandList.Add(_Command(Literal("spreadplayers"), Float2("center"), Float("spreadDistance"), Float("maxRange"), Boolean("respectTeams"), EntitiesSelector("targets")));
            commandList.Add(_Command(Literal("spreadplayers"), Float2("center"), Float("spreadDistance"), Float("maxRange"), Literal("under"), Integer("maxHeight"), Boolean("respectTeams"), EntitiesSelector("targets")));

            // This category Choice includes *, which the playsound category choice does not. Both
            // the category and the sound are optional.
            commandList.Add(_Command(Literal("stopsound"), PlayersSelector("targets"), Optional(Choice(new string[] { "*", "ambient", "block", "hostile", "neutral", "player", "record", "master", "music", "voice", "weather" })), Optional(FromLists("sound", false, new string[] { StaticList.SOUNDS }))));

            // The entity type comes from ENTITY_TYPES, and position and NBT are optional, in that
            // order.
            commandList.Add(_Command(Literal("summon"), FromLists("entity", false, new string[] { StaticList.ENTITY_TYPES }), Optional(Float3("pos")), Optional(NbtCompound("nbt"))));

            // Tag names for add and remove come from the dynamic TAGS list; list takes nothing
            // after it.
            commandList.Add(_Command(Literal("tag"), EntitiesSelector("targets"), Literal("add"), FromLists("name", true, new string[] { DynamicList.TAGS })));
            commandList.Add(_Command(Literal("tag"), EntitiesSelector("targets"), Literal("list")));
            commandList.Add(_Command(Literal("tag"), EntitiesSelector("targets"), Literal("remove"), FromLists("name", true, new string[] { DynamicList.TAGS })));

            // Team names come from the dynamic TEAM_NAMES list in every team form except leave,
            // which takes only the members.
            commandList.Add(_Command(Literal("team"), Literal("list"), Optional(FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }))));
            commandList.Add(_Command(Literal("team"), Literal("add"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Optional(JsonText("displayName"))));
            commandList.Add(_Command(Literal("team"), Literal("remove"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES })));
            commandList.Add(_Command(Literal("team"), Literal("empty"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES })));
            commandList.Add(_Command(Literal("team"), Literal("join"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Optional(ScoreHoldersSelector("members"))));
            commandList.Add(_Command(Literal("team"), Literal("leave"), ScoreHoldersSelector("members")));
            commandList.Add(_Command(Literal("team"), Literal("modify"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Literal("displayName"), JsonText("displayName")));
            // Each modify option is its own entry, with the option literal followed by its value:
            // a fixed Choice, a Boolean or JSON text.
            commandList.Add(_Command(Literal("team"), Literal("modify"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Literal("color"), Choice(new string[] { "reset", "black", "dark_blue", "dark_green", "dark_aqua", "dark_red", "dark_purple", "gold", "gray", "dark_gray", "blue", "green", "aqua", "red", "light_purple", "yellow", "white" })));
            commandList.Add(_Command(Literal("team"), Literal("modify"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Literal("friendlyFire"), Boolean("allowed")));
            commandList.Add(_Command(Literal("team"), Literal("modify"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Literal("seeFriendlyInvisibles"), Boolean("allowed")));
            commandList.Add(_Command(Literal("team"), Literal("modify"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Literal("nametagVisibility"), Choice(new string[] { "never", "hideForOtherTeams", "hideForOwnTeam", "always" })));
            commandList.Add(_Command(Literal("team"), Literal("modify"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Literal("deathMessageVisibility"), Choice(new string[] { "never", "hideForOtherTeams", "hideForOwnTeam", "always" })));
            commandList.Add(_Command(Literal("team"), Literal("modify"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Literal("collisionRule"), Choice(new string[] { "never", "pushOtherTeams", "pushOwnTeam", "always" })));
            commandList.Add(_Command(Literal("team"), Literal("modify"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Literal("prefix"), JsonText("prefix")));
            commandList.Add(_Command(Literal("team"), Literal("modify"), FromLists("team", true, new string[] { DynamicList.TEAM_NAMES }), Literal("suffix"), JsonText("suffix")));

            commandList.Add(_Command(Choice(new string[] { "teammsg", "tm" }), String("message")));

            // The six teleport forms share the tp alias through Choice. The first two both start
            // with an entity selector: this one ends there as the destination, while the next
            // reads it as targets and needs a destination selector after it.
            commandList.Add(_Command(Choice(new string[] { "teleport", "tp" }), EntitySelector("destination")));
            commandList.Add(_Command(Choice(new string[] { "teleport", "tp" }), EntitiesSelector("targets"), EntitySelector("destination")));
            commandList.Add(_Command(Choice(new string[] { "teleport", "tp" }), Float3("location")));
            // Only this form takes the optional rotation, and it uses DoubleRotation, unlike
            // setworldspawn and spawnpoint, which use FloatRotation.
            commandList.Add(_Command(Choice(new string[] { "teleport", "tp" }), EntitiesSelector("targets"), Float3("location"), Optional(DoubleRotation("rotation"))));
            commandList.Add(_Command(Choice(new string[] { "teleport", "tp" }), EntitiesSelector("targets"), Float3("location"), Literal("facing"), Float3("facingLocation")));
            // Facing an entity adds the literal entity and a single selector, with an optional
            // eyes or feet anchor at the end.
            commandList.Add(_Command(Choice(new string[] { "teleport", "tp" }), EntitiesSelector("targets"), Float3("location"), Literal("facing"), Literal("entity"), EntitySelector("facingEntity"), Optional(Choice(new string[] { "eyes", "feet" }))));

            commandList.Add(_Command(Literal("tellraw"), PlayersSelector("targets"), JsonText("message")));

            // Add and the second set form take a time through TimeArgument. The first set form
            // offers the named times day, noon, night and midnight.
            commandList.Add(_Command(Literal("time"), Literal("add"), TimeArgument("time")));
            commandList.Add(_Command(Literal("time"), Literal("query"), Choice(new string[] { "daytime", "gametime", "day" })));
            commandList.Add(_Command(Literal("time"), Literal("set"), Choice(new string[] { "day", "noon", "night", "midnight" })));
            commandList.Add(_Command(Literal("time"), Literal("set"), TimeArgument("time")));


            // Title has three groups of forms: clear or reset with nothing after, title, subtitle
            // or actionbar with JSON text, and times with three required integers.
            commandList.Add(_Command(Literal("title"), PlayersSelector("targets"), Choice(new string[] { "clear", "reset" })));
            commandList.Add(_Command(Literal("title"), PlayersSelector("targets"), Choice(new string[] { "title", "subtitle", "actionbar" }), JsonText("title")));
            commandList.Add(_Command(Literal("title"), PlayersSelector("targets"), Literal("times"), Integer("fadeIn"), Integer("stay"), Integer("fadeOut")));

            // Trigger with just the objective is complete; the add and set forms each need an
            // Integer value.
            commandList.Add(_Command(Literal("trigger"), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES })));
            commandList.Add(_Command(Literal("trigger"), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES }), Literal("add"), Integer("value")));
            commandList.Add(_Command(Literal("trigger"), FromLists("objective", true, new string[] { DynamicList.SCOREBOARD_NAMES }), Literal("set"), Integer("value")));

            commandList.Add(_Command(Literal("weather"), Choice(new string[] { "clear", "rain", "thunder" }), Optional(Integer("duration"))));

            // Add and set take a Double distance and an optional Integer time. Center takes a
            // two-float position, damage and warning each split into two literal subforms, and get
            // takes nothing.
            commandList.Add(_Command(Literal("worldborder"), Literal("add"), Double("distance"), Optional(Integer("time"))));
            commandList.Add(_Command(Literal("worldborder"), Literal("center"), Float2("pos")));
            commandList.Add(_Command(Literal("worldborder"), Literal("damage"), Literal("amount"), Float("damagePerBlock")));
            commandList.Add(_Command(Literal("worldborder"), Literal("damage"), Literal("buffer"), Float("distance")));
            commandList.Add(_Command(Literal("worldborder"), Literal("get")));
            commandList.Add(_Command(Literal("worldborder"), Literal("set"), Double("distance"), Optional(Integer("time"))));
            // The words distance and time appear twice here: first as the Literal chosen after
            // warning, then as the name of the Integer argument that follows it.
            commandList.Add(_Command(Literal("worldborder"), Literal("warning"), Literal("distance"), Integer("distance")));
            commandList.Add(_Command(Literal("worldborder"), Literal("warning"), Literal("time"), Integer("time")));

            // Assigned last, replacing the reference rather than adding to an existing list. Init
            // then stores this same instance under the ROOT key of CommandLists.
            AllCommands = commandList;
        }
        #region Helpers
        /// <summary>
        /// Generates and returns a new Command(). Short form.
        /// </summary>
        /// <param name="components"></param>
        /// <returns>Command instance.</returns>
        public static Command _Command(params Component[] components)
        {
            // The params array gives each call its own Component array, and every helper below
            // builds a new component instance. As a result, no component object is shared between
            // two commands in FillAllCommands.
            return new Command(components);
        }

        /// <summary>
        /// Generates and returns a new SubCommandComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="commandSetName">Name of the collection this command sub command set belongs to.</param>
        /// <returns>Component instance that requests a recursive lookup of the CommandLists parameter value of CommandStructure.</returns>
        public static Component AnyCommand(string commandSetName) => new SubCommandComponent(commandSetName);

        /// <summary>
        /// Generates and returns a new LiteralComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="literal">string value - content of the argument component.</param>
        /// <returns>Component instance.</returns>
        public static Component Literal(string literal) => new LiteralComponent(literal);
        /// <summary>
        /// Generates and returns a new OptionalComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="optionalComponent">The component that may be left out.</param>
        /// <returns>Component instance.</returns>
        public static Component Optional(Component optionalComponent) => new OptionalComponent(optionalComponent);
        /// <summary>
        /// Generates and returns a new ChoiceComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="choices">string enumeration - only one will be used at match-time - there has to be at least one function parameter defined.</param>
        /// <returns>Component instance.</returns>
        public static Component Choice(params string[] choices) => new ChoiceComponent(choices);

        /// <summary>
        /// Generates and returns a new BooleanArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component Boolean(string argumentName) => new BooleanArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new IntegerArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component Integer(string argumentName) => new IntegerArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new IntegerDuoArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component Integer2(string argumentName) => new IntegerDuoArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new IntegerTrioArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component Integer3(string argumentName) => new IntegerTrioArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new IntegerRangeArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component IntegerRange(string argumentName) => new IntegerRangeArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new FloatArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component Float(string argumentName) => new FloatArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new FloatDuoArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component Float2(string argumentName) => new FloatDuoArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new FloatTrioArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component Float3(string argumentName) => new FloatTrioArgumentComponent(argumentName);

        /// <summary>
        /// Generates and returns a new FloatRotationArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component FloatRotation(string argumentName) => new FloatRotationArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new DoubleArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component Double(string argumentName) => new DoubleArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new DoubleRotationArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component DoubleRotation(string argumentName) => new DoubleRotationArgumentComponent(argumentName);

        /// <summary>
        /// Generates and returns a new StringArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component String(string argumentName) => new StringArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new UuidArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component Uuid(string argumentName) => new UuidArgumentComponent(argumentName);

        /// <summary>
        /// Generates and returns a new FromListComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <param name="isDynamic">Object will expect to find the list in either the CommandStructure.Lists or the CommandStructure.DynamicList.</param>
        /// <param name="listNames">The key name of every (static or dynamic) list that are expected to be parsable.</param>
        /// <returns>Component instance.</returns>
        public static Component FromLists(string argumentName, bool isDynamic, params string[] listNames) => new FromListComponent(argumentName, isDynamic, listNames);

        /// <summary>
        /// Generates and returns a new JsonTextArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component JsonText(string argumentName) => new JsonTextArgumentComponent(argumentName);

        /// <summary>
        /// Generates and returns a new NbtPathArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component NbtPath(string argumentName) => new NbtPathArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new NbtCompoundArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component NbtCompound(string argumentName) => new NbtCompoundArgumentComponent(argumentName);

        /// <summary>
        /// Generates and returns a new TimeArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component TimeArgument(string argumentName) => new TimeArgumentComponent(argumentName);

        /// <summary>
        /// Generates and returns a new EntitySelectorArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component EntitySelector(string argumentName) => new EntitySelectorArgumentComponent(argumentName, false, false);
        /// <summary>
        /// Generates and returns a new EntitySelectorArgumentComponent() with a preset SELECTOR_TARGET_MULTIPLE of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component EntitiesSelector(string argumentName) => new EntitySelectorArgumentComponent(argumentName, true, false);
        /// <summary>
        /// Generates and returns a new EntitySelectorArgumentComponent() with a preset SELECTOR_TARGET_SINGLE of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component PlayerSelector(string argumentName) => new EntitySelectorArgumentComponent(argumentName, false, true);
        /// <summary>
        /// Generates and returns a new EntitySelectorArgumentComponent() with a preset SELECTOR_PLAYER_MULTIPLE of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component PlayersSelector(string argumentName) => new EntitySelectorArgumentComponent(argumentName, true, true);
        /// <summary>
        /// Generates and returns a new StringArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component ScoreHolderSelector(string argumentName) => new StringArgumentComponent(argumentName);
        /// <summary>
        /// Generates and returns a new StringArgumentComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component ScoreHoldersSelector(string argumentName) => new StringArgumentComponent(argumentName);

        /// <summary>
        /// Generates and returns a new ItemPredicateComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component ItemPredicate(string argumentName) => new ItemPredicateComponent(argumentName);
        /// <summary>
        /// Generates and returns a new BlockPredicateComponent() of the type Component. Short form.
        /// </summary>
        /// <param name="argumentName">The human readable representation of the argument, when the command is completed in-game.</param>
        /// <returns>Component instance.</returns>
        public static Component BlockPredicate(string argumentName) => new BlockPredicateComponent(argumentName);
        #endregion
    }
}
