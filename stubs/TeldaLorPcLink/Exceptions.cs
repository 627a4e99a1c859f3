// Stand-in for the meter maker's device library (and the meter), written for this project.
using System;

namespace TeldaLor.PcLink.Exceptions
{
    /// <summary>The meter does not support the command (for example, it has no target ranges).</summary>
    public class NotSupportCommand : Exception
    {
        public NotSupportCommand(string message = "The meter does not support this command.") : base(message) { }
    }
}
