/*
 * App implements this by showing a balloon and returning true.
 */
namespace InputMethod.Presentation
{
    using System.Collections.Generic;

    public interface IActivationHandler
    {
        bool Activate(IList<string> args);
    }
}
