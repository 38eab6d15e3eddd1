/*
 * Checks how many characters of an input each kind of command component accepts, and then where a
 * whole Command reports that its input stops fitting. Each test builds components directly and
 * passes them a string. Taken turns a failed ValidateInput into -1, so one assertion covers both
 * an accepted length and a rejection. The constructor loads the shared command data before each
 * test, and the load itself happens only once through EditorData.Load.
 */
using MAP.Objects;
using Xunit;

namespace MAP.Tests
{
    /// <summary>The rules that validation rests on: how much of the input each component takes.</summary>
    public class ComponentTests
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so this runs each time, but EditorData.Load
        /// does the work only on its first call.
        /// </summary>
        public ComponentTests() { EditorData.Load(); }

        /// <summary>
        /// Returns the character count that ValidateInput reports on success, or -1 on failure, so
        /// a rejection and an accepted length compare in one Assert.Equal.
        /// </summary>
        private static int Taken(Component component, string input)
        {
            return component.ValidateInput(input, out int characters) ? characters : -1;
        }

        [Fact]
        public void NumbersTakeOneWordWithTheirSuffix()
        {
            // Only the token before the first space counts, so "12 rest" gives 2 and the trailing
            // text is left for later components.
            Assert.Equal(2, Taken(new IntegerArgumentComponent("n"), "12 rest"));
            Assert.Equal(-1, Taken(new IntegerArgumentComponent("n"), "1.5"));
            Assert.Equal(3, Taken(new FloatArgumentComponent("n"), "1.5 rest"));
            // The suffix is part of the number token, so "2.5d" is 4 characters.
            Assert.Equal(4, Taken(new DoubleArgumentComponent("n"), "2.5d"));
            // The time unit is taken with its number, so "20t" is 3 characters.
            Assert.Equal(3, Taken(new TimeArgumentComponent("t"), "20t rest"));
            Assert.Equal(-1, Taken(new TimeArgumentComponent("t"), "x"));
            Assert.Equal(4, Taken(new BooleanArgumentComponent("b"), "true rest"));
            Assert.Equal(-1, Taken(new BooleanArgumentComponent("b"), "yes"));
        }

        [Fact]
        public void CoordinatesTakeEachAxisAbsoluteOrRelative()
        {
            // Three axes plus the two spaces between them make "~ ~ ~" 5 characters. Each axis may
            // be plain, ~-relative or ^-local, with an optional number after the sign, as in "~-2"
            // and "^3".
            Assert.Equal(5, Taken(new IntegerTrioArgumentComponent("pos"), "~ ~ ~ rest"));
            Assert.Equal(8, Taken(new IntegerTrioArgumentComponent("pos"), "1 ~-2 ^3 rest"));
            // Two axes, a fraction in an integer trio, and a trailing space with no third axis are
            // all rejected.
            Assert.Equal(-1, Taken(new IntegerTrioArgumentComponent("pos"), "1 2"));
            Assert.Equal(-1, Taken(new IntegerTrioArgumentComponent("pos"), "1 2.5 3"));
            Assert.Equal(-1, Taken(new IntegerTrioArgumentComponent("pos"), "1 2 "));
            // Float trios accept a fraction after ^, so "^ ^ ^0.5" is 8 characters.
            Assert.Equal(8, Taken(new FloatTrioArgumentComponent("pos"), "^ ^ ^0.5 rest"));
            Assert.Equal(3, Taken(new IntegerDuoArgumentComponent("pos"), "~ 4"));
            Assert.Equal(5, Taken(new FloatDuoArgumentComponent("pos"), "0.5 ~"));
            Assert.Equal(5, Taken(new DoubleRotationArgumentComponent("rot"), "~ ~90"));
            // A rotation rejects ^ even though ~ is allowed.
            Assert.Equal(-1, Taken(new DoubleRotationArgumentComponent("rot"), "^ ~"));
            // A single-angle rotation stops after its one value.
            Assert.Equal(1, Taken(new FloatRotationArgumentComponent("angle"), "~ rest"));
        }

        [Fact]
        public void RangesNeedAtLeastOneBoundInOrder()
        {
            var range = new IntegerRangeArgumentComponent("range");
            Assert.Equal(4, Taken(range, "1..5"));
            // Either bound may be left out, as in "..5" (3 characters) and "3..".
            Assert.Equal(3, Taken(range, "..5 rest"));
            Assert.Equal(3, Taken(range, "3.."));
            // Equal bounds pass, but a reversed pair and non-numeric bounds fail.
            Assert.Equal(4, Taken(range, "5..5"));
            Assert.Equal(-1, Taken(range, "5..1"));
            Assert.Equal(-1, Taken(range, "a..b"));
        }

        [Fact]
        public void TextArgumentsEndAtTheirQuoteOrBracket()
        {
            // A quoted string counts its quotes and may hold spaces, so "\"a b\"" is 5 characters.
            // An unquoted string ends at the first space.
            Assert.Equal(5, Taken(new StringArgumentComponent("s"), "\"a b\" rest"));
            Assert.Equal(4, Taken(new StringArgumentComponent("s"), "word rest"));
            Assert.Equal(12, Taken(new JsonTextArgumentComponent("j"), "{\"text\":\"x\"} rest"));
            Assert.Equal(7, Taken(new JsonTextArgumentComponent("j"), "[\"a\",1] rest"));
            // Nesting is matched: the text runs to the brace that closes the first one, 35
            // characters here, despite the inner ] and }.
            Assert.Equal(35, Taken(new JsonTextArgumentComponent("j"), "{\"text\":\"a\",\"extra\":[{\"text\":\"b\"}]} rest"));
            Assert.Equal(11, Taken(new JsonTextArgumentComponent("j"), "[[\"a\"],\"b\"] rest"));
            // Input that opens with neither { nor [ is rejected.
            Assert.Equal(-1, Taken(new JsonTextArgumentComponent("j"), "plain"));
            Assert.Equal(5, Taken(new NbtCompoundArgumentComponent("n"), "{a:1} rest"));
            // NBT braces nest the same way, so "{a:{b:1},c:2}" is 13 characters. Input without an
            // opening brace fails.
            Assert.Equal(13, Taken(new NbtCompoundArgumentComponent("n"), "{a:{b:1},c:2} rest"));
            Assert.Equal(-1, Taken(new NbtCompoundArgumentComponent("n"), "a:1"));
            // A UUID is taken whole as 36 characters, and text not in that form fails.
            Assert.Equal(36, Taken(new UuidArgumentComponent("u"), "dd12be42-52a9-4a91-a8a1-11c01849e498"));
            Assert.Equal(-1, Taken(new UuidArgumentComponent("u"), "not-a-uuid"));
        }

        [Fact]
        public void SelectorsTakeTheirBracketsOrAUuid()
        {
            Assert.Equal(2, Taken(new EntitySelectorArgumentComponent("t", true, false), "@e rest"));
            // The bracket part is taken whole even with a space inside, so "@e[type=cow, x=1]" is
            // 17 characters.
            Assert.Equal(17, Taken(new EntitySelectorArgumentComponent("t", true, false), "@e[type=cow, x=1] rest"));
            Assert.Equal(11, Taken(new EntitySelectorArgumentComponent("t", false, false), "@e[limit=1]"));
            Assert.Equal(24, Taken(new EntitySelectorArgumentComponent("t", false, true), "@e[limit=1, type=player] rest"));
            // With the second flag true, a UUID or a plain name is taken as one word, and the
            // coordinates after it are left.
            Assert.Equal(36, Taken(new EntitySelectorArgumentComponent("t", false, true), "dd12be42-52a9-4a91-a8a1-11c01849e498 ~ ~ ~"));
            Assert.Equal(5, Taken(new EntitySelectorArgumentComponent("t", false, true), "Steve rest"));
            // With the first flag false, a bare @e and an @e without limit=1 are rejected, while
            // @e[limit=1] and @s[tag=x] pass.
            Assert.Equal(-1, Taken(new EntitySelectorArgumentComponent("t", false, false), "@e rest"));
            Assert.Equal(-1, Taken(new EntitySelectorArgumentComponent("t", false, false), "@e[type=cow] rest"));
            Assert.Equal(11, Taken(new EntitySelectorArgumentComponent("t", true, true), "@a[tag=vip] rest"));
            Assert.Equal(9, Taken(new EntitySelectorArgumentComponent("t", false, false), "@s[tag=x] rest"));
        }

        [Fact]
        public void LiteralsChoicesAndListsMatchTheWholeFirstWord()
        {
            // A literal matches only a whole first word, so "giver" fails for give.
            Assert.Equal(4, Taken(new LiteralComponent("give"), "give @p"));
            Assert.Equal(-1, Taken(new LiteralComponent("give"), "giver"));
            Assert.Equal(3, Taken(new ChoiceComponent("add", "set"), "set 1"));
            // An optional component takes 0 characters on empty input but still rejects a word
            // that does not match.
            Assert.Equal(0, Taken(new OptionalComponent(new LiteralComponent("x")), ""));
            Assert.Equal(-1, Taken(new OptionalComponent(new LiteralComponent("x")), "y"));

            // Entries in the static EFFECTS list match with or without the minecraft: namespace:
            // 15 characters for "minecraft:speed" and 5 for "speed".
            var effects = new FromListComponent("effect", false, CommandStructure.StaticList.EFFECTS);
            Assert.Equal(15, Taken(effects, "minecraft:speed 10"));
            Assert.Equal(5, Taken(effects, "speed"));
            Assert.Equal(-1, Taken(effects, "minecraft:flying"));
            // With the flag true and the dynamic scoreboard list, an arbitrary name is accepted as
            // one word, here 7 characters.
            Assert.Equal(7, Taken(new FromListComponent("objective", true, CommandStructure.DynamicList.SCOREBOARD_NAMES), "anyname"));
        }

        [Fact]
        public void ACommandIsInvalidWhereItsInputStopsFitting()
        {
            // give takes a literal, a selector, an item and an optional count, in that order.
            var give = new Command(new LiteralComponent("give"), new EntitySelectorArgumentComponent("targets", true, true), new ItemPredicateComponent("item"), new OptionalComponent(new IntegerArgumentComponent("count")));

            Assert.False(give.CommandIsInvalidAtIndex("give @p stone 5", out _));
            Assert.False(give.CommandIsInvalidAtIndex("give @p stone", out _));
            // The reported index is where the failing part begins. "five" starts after "give @p
            // stone ", and a missing required item reports the end of "give @p".
            Assert.True(give.CommandIsInvalidAtIndex("give @p stone five", out int at));
            Assert.Equal("give @p stone ".Length, at);
            Assert.True(give.CommandIsInvalidAtIndex("give @p", out at));
            Assert.Equal("give @p".Length, at);
        }
    }
}
