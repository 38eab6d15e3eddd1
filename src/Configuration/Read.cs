/*
 * Loads the command data kept beside the executable. GetStaticLists turns each text file of one
 * folder into a named list of words, and GetCommandSets turns each XML file of another folder into
 * a named set of Command objects; both key their results by file name without extension.
 * GetCommandSets walks the XML node by node and collects the components of each command element.
 * It hands each element's attributes to CreateComponent, which picks the component class from the
 * type attribute using the names held in Attribute.
 */
using MAP.Objects;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;

namespace MAP.Configuration
{
    public static class Read
    {
        /// <summary>
        /// BaseDirectory is used rather than the working directory, so the data folders are found
        /// beside the executable wherever the program is started from.
        /// </summary>
        private readonly static string ExecutableDirectory = AppDomain.CurrentDomain.BaseDirectory;

        public static Dictionary<string, ICollection<string>> GetStaticLists()
        {
            Dictionary<string, ICollection<string>> lists = new Dictionary<string, ICollection<string>>();
            // Each file yields one dictionary entry, and Add throws if two files reduce to the
            // same key, for example "items.txt" and "items.csv".
            foreach (string file in Directory.GetFiles(Path.Combine(ExecutableDirectory, "CommandStructure", "1.19.2", "StaticLists")))
            {
                // Lines are separated only where the file uses the platform's newline sequence,
                // and blank lines are dropped.
                List<string> lines = System.IO.File.ReadAllText(file).Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries).ToList();
                // Each namespaced entry is also added without its prefix, so "minecraft:stone"
                // puts both "minecraft:stone" and "stone" in the list, with the original lines
                // kept first.
                List<string> lineswithoutMinecraftNames = lines.Where(fileLine => fileLine.StartsWith("minecraft:")).Select(fileLine => fileLine.Substring("minecraft:".Length)).ToList();
                // Tag entries keep their '#', so "#minecraft:logs" adds "#logs"; such lines do not
                // start with "minecraft:", so the previous filter skips them.
                List<string> tagLines = lines.Where(fileLine => fileLine.StartsWith("#minecraft:")).Select(fileLine => "#" + fileLine.Substring("#minecraft:".Length)).ToList();
                lines.AddRange(lineswithoutMinecraftNames);
                lines.AddRange(tagLines);
                FileInfo listFileInfo = new FileInfo(file);
                // The key is the file name with its extension text removed, so "blocks.txt" is
                // stored as "blocks".
                lists.Add(listFileInfo.Name.Replace(listFileInfo.Extension, string.Empty), lines);
            }
            return lists;
        }

        public static Dictionary<string, ICollection<Command>> GetCommandSets()
        {
            Dictionary<string, ICollection<Command>> commandsFromFiles = new Dictionary<string, ICollection<Command>>();
            foreach (string file in Directory.GetFiles(Path.Combine(ExecutableDirectory, "CommandStructure", "1.19.2", "Commands")))
            {
                using (XmlReader reader = XmlReader.Create(file))
                {
                    ICollection<Command> commands = new List<Command>();
                    FileInfo commandSetInfo = new FileInfo(file);
                    // The list is registered before parsing and filled in place, so the set exists
                    // even when the file holds no commands.
                    commandsFromFiles.Add(commandSetInfo.Name.Replace(commandSetInfo.Extension, string.Empty), commands);
                    List<Component> commandComponents = null;
                    // MoveToContent stops on the root element and the first Read moves past it, so
                    // the root element itself is never matched below.
                    reader.MoveToContent();
                    while (reader.Read())
                    {
                        // A command start tag begins a fresh component list; a component element
                        // met before any command element finds the list null and throws.
                        if (reader.NodeType.Equals(XmlNodeType.Element) && reader.Name.Equals("command"))
                        {
                            commandComponents = new List<Component>();
                        }
                        // Elements without attributes are skipped. Reading the attributes leaves
                        // the reader on an attribute node, so no later check matches in this pass.
                        if (reader.NodeType.Equals(XmlNodeType.Element) && reader.Name.Equals("component") && reader.AttributeCount > 0)
                        {
                            Dictionary<string, string> attributes = new Dictionary<string, string>();
                            while (reader.MoveToNextAttribute())
                            {
                                attributes.Add(reader.Name, reader.Value);
                            }
                            commandComponents.Add(CreateComponent(attributes));
                        }
                        if (reader.NodeType.Equals(XmlNodeType.Element) && reader.Name.Equals("optional-component") && reader.AttributeCount > 0)
                        {
                            Dictionary<string, string> attributes = new Dictionary<string, string>();
                            while (reader.MoveToNextAttribute())
                            {
                                attributes.Add(reader.Name, reader.Value);
                            }
                            commandComponents.Add(new OptionalComponent(CreateComponent(attributes)));
                        }
                        // Components become a command only at the closing tag; a self-closing
                        // command element produces no EndElement node and adds no command.
                        if (reader.NodeType.Equals(XmlNodeType.EndElement) && reader.Name.Equals("command"))
                        {
                            commands.Add(new Command(commandComponents.ToArray()));
                        }
                    }
                }
            }
            return commandsFromFiles;
        }

        /// <summary>
        /// A missing required attribute makes the dictionary indexer throw KeyNotFoundException,
        /// and an unrecognised type returns null, which the caller stores as it is.
        /// </summary>
        private static Component CreateComponent(Dictionary<string, string> attributes)
        {
            switch (attributes[Attribute.TYPE])
            {
                case "literal": return new LiteralComponent(attributes[Attribute.VALUE]);
                // Choices are separated by '|', so the value "on|off" gives the two choices "on"
                // and "off".
                case "choice": return new ChoiceComponent(attributes[Attribute.VALUE].Split('|'));
                case "boolean": return new BooleanArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "integer": return new IntegerArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "integer-duo": return new IntegerDuoArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "integer-trio": return new IntegerTrioArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "integer-range": return new IntegerRangeArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "float": return new FloatArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "float-duo": return new FloatDuoArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "float-trio": return new FloatTrioArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "float-rotation": return new FloatRotationArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "double": return new DoubleArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "double-rotation": return new DoubleRotationArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "double-time": return new TimeArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "string": return new StringArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "uuid": return new UuidArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "json-text": return new JsonTextArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "nbt-path": return new NbtPathArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "nbt-compound": return new NbtCompoundArgumentComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "item-predicate": return new ItemPredicateComponent(attributes[Attribute.ARGUMENT_NAME]);
                case "block-predicate": return new BlockPredicateComponent(attributes[Attribute.ARGUMENT_NAME]);
                // Convert.ToBoolean accepts "true" or "false" in any case and throws
                // FormatException otherwise; only an entity-type of exactly "player" limits the
                // selector to players.
                case "entity-selector": return new EntitySelectorArgumentComponent(attributes[Attribute.ARGUMENT_NAME], Convert.ToBoolean(attributes[Attribute.ALLOW_MULTIPLE]), attributes[Attribute.ENTITY_TYPE].Equals("player"));
                case "scoreholder-selector": return new ScoreholderSelectorArgumentComponent(attributes[Attribute.ARGUMENT_NAME], Convert.ToBoolean(attributes[Attribute.ALLOW_MULTIPLE]));
                case "list": return new FromListComponent(attributes[Attribute.ARGUMENT_NAME], Convert.ToBoolean(attributes[Attribute.IS_DYNAMIC_LIST]), attributes[Attribute.LIST_NAMES].Split('|'));
                case "sub-command": return new SubCommandComponent(attributes[Attribute.COMMAND_SET_NAME]);
                default: return null;
            }
        }
    }

    static class Attribute
    {
        internal readonly static string TYPE = "type";
        internal readonly static string VALUE = "value";
        internal readonly static string ARGUMENT_NAME = "argument-name";
        internal readonly static string COMMAND_SET_NAME = "command-set";
        internal readonly static string LIST_NAMES = "list-names";
        internal readonly static string IS_DYNAMIC_LIST = "list-is-dynamic";
        internal readonly static string ENTITY_TYPE = "entity-type";
        internal readonly static string ALLOW_MULTIPLE = "allow-multiple";
    }
}
