/*
 * Vertical placement against a ring: the outer edge, the center or the inner edge.
 */
namespace HMI.Layouts
{
	public enum CircularVertAlign
    {
        Outer,
        Center,
        Inner
    }
}
