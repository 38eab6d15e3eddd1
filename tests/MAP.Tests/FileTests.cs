/*
 * Exercises File and CommandStructure against the shipped command data. The tests cover per-line
 * validation of an opened file, execute chains, saving edits, suggestions and a set of common
 * commands. Files come from EditorData.WriteFile. Each check is the character index where a line
 * stops fitting, with -1 meaning the whole line is valid.
 */
using System.Linq;
using Xunit;

namespace MAP.Tests
{
    public class FileTests
    {
        public FileTests() { EditorData.Load(); }

        [Fact]
        public void OpeningAFileChecksEachLineAgainstTheShippedData()
        {
            // Each line is validated on its own. InvalidAtIndex gives -1 for a line that fits, and
            // otherwise the offset of the first part that does not, such as the unknown effect
            // after "effect give @a ".
            var file = new File(EditorData.WriteFile(
                "effect give @a minecraft:speed 30 1",
                "effect give @a minecraft:flying 30",
                "gamemode hardcore",
                "execute as @a run say hi",
                "execute as @a at @s positioned ~ ~1 ~ run say hi"));

            Assert.Equal(5, file.LinesAmount);
            Assert.Equal(-1, file.InvalidAtIndex(0));
            Assert.Equal("effect give @a ".Length, file.InvalidAtIndex(1));
            // hardcore is not an accepted mode, so the line fails right after "gamemode ".
            Assert.Equal("gamemode ".Length, file.InvalidAtIndex(2));
            Assert.Equal(-1, file.InvalidAtIndex(3));
            // Both execute lines pass, with one subcommand or several before run.
            Assert.Equal(-1, file.InvalidAtIndex(4));
        }

        [Fact]
        public void AnUnknownCommandAfterExecuteRunIsInvalid()
        {
            // An unknown command after run fails, and so does an execute with nothing to finish
            // it. A score range such as 1.. is accepted inside a condition.
            Assert.NotEqual(-1, CommandStructure.CommandIsInvalidAtIndex("execute as @a run fly away"));
            Assert.NotEqual(-1, CommandStructure.CommandIsInvalidAtIndex("execute as @a"));
            Assert.Equal(-1, CommandStructure.CommandIsInvalidAtIndex("execute if score @s points matches 1.. run kill @s"));
        }

        [Fact]
        public void AConditionMayEndAnExecuteCommand()
        {
            // An if or unless condition may end an execute command, even after store.
            Assert.Equal(-1, CommandStructure.CommandIsInvalidAtIndex("execute if entity @e[type=minecraft:zombie]"));
            Assert.Equal(-1, CommandStructure.CommandIsInvalidAtIndex("execute unless data entity @s SelectedItem"));
            Assert.Equal(-1, CommandStructure.CommandIsInvalidAtIndex("execute store result score #count kills if entity @e[type=minecraft:zombie]"));
            // A word after a final condition that is not a subcommand fails at that word.
            Assert.Equal("execute if entity @e ".Length, CommandStructure.CommandIsInvalidAtIndex("execute if entity @e notacommand"));
        }

        [Fact]
        public void SavingWritesTheEditedLinesBack()
        {
            string path = EditorData.WriteFile("say one", "say two");
            var file = new File(path);
            file.UpdateLine(0, line => line + "!");
            file.InsertLine(2, "say three");
            file.RemoveLine(1);

            // SaveToDisk reports success and writes the edited lines back to the same path.
            Assert.True(file.SaveToDisk());
            Assert.Equal(new[] { "say one!", "say three" }, System.IO.File.ReadAllLines(path));
        }

        [Fact]
        public void SuggestionsFollowThePartialCommand()
        {
            // GetSuggestions takes the partial command, including its trailing space, and offers
            // words for the next position.
            Assert.Contains("give", CommandStructure.GetSuggestions("effect "));
            // Namespaced entries are offered one part at a time: the namespace, then up to the next dot.
            Assert.Contains("speed", CommandStructure.GetSuggestions("effect give @p "));
            Assert.Contains("minecraft:", CommandStructure.GetSuggestions("effect give @p "));
            Assert.Contains("entity.", CommandStructure.GetSuggestions("playsound "));
            Assert.Contains("run", CommandStructure.GetSuggestions("execute as @a "));
            // The optional criterion reads the dynamic CRITERIA list, which starts empty.
            Assert.Empty(CommandStructure.GetSuggestions("advancement grant @p only story/root "));
        }

        [Fact]
        public void CommonCommandsTheGameAcceptsOpenValid()
        {
            // The list includes commands whose trailing arguments are all optional, such as kill,
            // spawnpoint and difficulty.
            string[] commands =
            {
                "fill ~ ~ ~ ~5 ~5 ~5 minecraft:air",
                "setblock 0 64 0 minecraft:obsidian",
                "schedule function ns:tick 20t",
                "team modify red deathMessageVisibility hideForOtherTeams",
                "loot give @p mine ~ ~-1 ~ mainhand",
                "data modify block ~ ~-1 ~ Items append from entity @s SelectedItem",
                "data modify entity @s Motion set from storage ns:store motion",
                "data modify storage ns:store list insert 0 value {a:1b}",
                "kill",
                "gamemode creative",
                "spawnpoint",
                "spectate",
                "difficulty",
                "forceload query",
                "bossbar set ns:bar players",
                "loot spawn ~ ~ ~ fish minecraft:gameplay/fishing ~ ~ ~",
            };

            // Every command must be fully valid. The last check shows that an extra word after a
            // complete fill fails at that word.
            Assert.All(commands, command => Assert.Equal(-1, CommandStructure.CommandIsInvalidAtIndex(command)));
            Assert.Equal("fill ~ ~ ~ ~5 ~5 ~5 minecraft:air ".Length, CommandStructure.CommandIsInvalidAtIndex("fill ~ ~ ~ ~5 ~5 ~5 minecraft:air notamode"));
        }
    }
}
