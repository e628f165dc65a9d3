/*
 * Checks whether an argument list holds a given switch, ignoring case, e.g. "/Silent" matches
 * "/silent".
 */
namespace InputMethod.Presentation
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    public static class ArgumentsHelper
    {
        public static bool Contains(IEnumerable<string> args, string argument)
        {
            return args.Any(arg => string.Equals(arg, argument, StringComparison.OrdinalIgnoreCase));
        }
    }
}
