/*
 * Screen edge the taskbar occupies; Left to Bottom are 0 to 3, as in ABE.
 */
using System.Windows.Forms;

namespace LanraFen
{
    public enum TaskbarPosition
    {
        Unknown = -1,
        Left,
        Top,
        Right,
        Bottom,
    }
}
