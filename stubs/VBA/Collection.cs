// Stand-in for the VBA library's Collection (VBE6/msvbvm), which no served package provides.
// 006_ESSystem only names it as a parameter and property type and calls none of its members.
namespace VBA
{
    public class Collection
    {
    }
}
