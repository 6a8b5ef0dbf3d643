/*
 * Holds the name of the text file used for trace output.
 */
namespace BradaTor
{
    internal static class modGeneral
    {
        public const string VBTRACETXTFILE = "VelveZo.txt";
    }
}
