/*
 * Names the two orders, horizontal or vertical, in which filling proceeds.
 */
namespace CustomControls
{
    public enum FillDirection
    {
        LeftToRight,
        TopToBottom
    }
}
