// Stand-in for the Scripting Runtime's Dictionary (scrrun.dll), which no served package provides.
// It holds only what the suite's code calls: 004_ESCBase passes a Dictionary through its events
// and calls none of its members.
namespace Scripting
{
    public class Dictionary
    {
    }
}
