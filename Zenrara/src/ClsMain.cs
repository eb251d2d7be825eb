/*
 * Declares an empty class with no members.
 */
namespace Zenrara;
class ClsMain
{
}
