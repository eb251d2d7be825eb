/*
 * Holds a name, an integer and a double, each preset to a default value.
 */
namespace Zenrara
{
    internal class Abc
    {
        public string MyName { get; set; } = "Hello";
        public int    N1     { get; set; } = 2;
        public double D1     { get; set; } = 55.5;
    }
}
