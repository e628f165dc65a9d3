/*
 * Flags for view state; Visible is the only flag besides None.
 */
namespace InputMethod.Presentation
{
    using System;

    [Flags]
    public enum ViewFlags
    {
        None = 0,
        Visible = 1,
    }
}
