/*
 * Holds RunTests, an entry point whose body does nothing.
 */
namespace Zenrara
{
    internal static class RunTestsModule
    {
        public static void RunTests()
        {
        }
    }
}
