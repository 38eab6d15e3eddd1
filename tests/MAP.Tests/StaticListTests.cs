/*
 * Checks that commands drawing on the static lists of game names validate when given real entries,
 * and fail at the entry when it is in no list. The valid commands go through File line by line,
 * and the failing ones go through CommandStructure directly.
 */
using System.Linq;
using Xunit;

namespace MAP.Tests
{
    public class StaticListTests
    {
        public StaticListTests() { EditorData.Load(); }

        [Fact]
        public void RealCommandsNamingEachListOpenValid()
        {
            // Entries appear both with and without the minecraft: namespace, and one structure is
            // named by a # tag.
            string[] commands =
            {
                "advancement grant @p only minecraft:story/mine_stone",
                "attribute @s minecraft:generic.max_health base set 40",
                "locate biome minecraft:deep_dark",
                "item replace block ~ ~ ~ container.26 with minecraft:stone 1",
                "gamerule doDaylightCycle false",
                "execute store result entity @s Health float 0.5 run time query gametime",
                "effect give @a minecraft:night_vision 60 0 true",
                "enchant @p sharpness 5",
                "item replace entity @p hotbar.8 with minecraft:torch",
                "summon minecraft:warden ~ ~1 ~",
                "execute align xz positioned ~0.5 ~ ~0.5 run particle minecraft:end_rod ~ ~ ~",
                "place feature minecraft:ore_diamond_large ~ ~ ~",
                "gamerule randomTickSpeed 3",
                "loot give @p loot minecraft:chests/ancient_city",
                "locate poi minecraft:lodestone",
                "recipe give @a minecraft:lodestone",
                "scoreboard objectives add jumps minecraft.custom:minecraft.jump",
                "scoreboard objectives setdisplay sidebar.team.gold jumps",
                "playsound minecraft:entity.warden.sonic_boom hostile @a ~ ~ ~ 1 1",
                "locate structure minecraft:ancient_city",
                "locate structure #minecraft:village",
            };
            var file = new File(EditorData.WriteFile(commands));

            // Every index from 0 to the last line must validate to -1, so a bad entry shows its
            // line number in the failure.
            Assert.All(Enumerable.Range(0, commands.Length), line => Assert.Equal(-1, file.InvalidAtIndex(line)));
        }

        [Fact]
        public void AnEntryInNoListIsInvalidAtThatEntry()
        {
            // A name missing from its list fails at the start of that name, not at the end of the
            // line.
            Assert.Equal("locate biome ".Length, CommandStructure.CommandIsInvalidAtIndex("locate biome minecraft:moon"));
            Assert.Equal("effect give @a ".Length, CommandStructure.CommandIsInvalidAtIndex("effect give @a minecraft:flying 10"));
        }
    }
}
