
/*
 * Holds one shared CDataSubset instance, created when the class initializes.
 */
namespace Zenrara;
static class UpgradeSupport
{
    internal static CDataSubset CDataSubset_definst = new CDataSubset();
}
