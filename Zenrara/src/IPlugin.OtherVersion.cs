/*
 * Declares plugin contracts: an int-returning entry point, a name, a description, and a separate
 * self-test.
 */
namespace Zenrara
{
    public interface IPlugin
    {
        int MainSub();
        string Name();
        string Description();
    }

    public interface ISelfTest
    {
        int SelfTest(string s);
    }
}
