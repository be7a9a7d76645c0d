using System;

namespace TormeVex
{
    /// <summary>A machine that works with the server.</summary>
    public static class clsMachine
    {
        /// <summary>The machine ID under which the web Braberen (the server's own web client) is known.</summary>
        public static readonly Guid WEB_BRABEREN_MACHINE_ID = new Guid("00000000-0000-0000-0000-000000000001");
    }
}
