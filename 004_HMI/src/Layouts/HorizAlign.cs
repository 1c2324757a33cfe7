/*
 * Horizontal alignment choices: left, center or right.
 */
namespace HMI.Layouts
{
    public enum HorizAlign
    {
        Left,
        Center,
        Right
    }
}
