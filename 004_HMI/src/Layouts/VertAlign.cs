/*
 * Vertical alignment choices: top, middle or bottom.
 */
namespace HMI.Layouts
{
    public enum VertAlign
    {
        Top,
        Middle,
        Bottom
    }
}
