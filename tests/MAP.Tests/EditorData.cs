/*
 * Shared test helpers: a one-time load of the command data, guarded by a lock, and a writer for
 * temporary .mcfunction files.
 */
using System.IO;
using MAP;

namespace MAP.Tests
{
    /// <summary>Loads the shipped command data once, as Program.Main does before the window opens.</summary>
    internal static class EditorData
    {
        private static readonly object gate = new object();
        private static bool loaded;

        public static void Load()
        {
            // The lock and the loaded flag together keep CommandStructure.Init to a single call
            // even when test classes run in parallel.
            lock (gate)
            {
                if (!loaded)
                {
                    CommandStructure.Init();
                    loaded = true;
                }
            }
        }

        public static string WriteFile(params string[] lines)
        {
            string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".mcfunction");
            System.IO.File.WriteAllLines(path, lines);
            return path;
        }
    }
}
