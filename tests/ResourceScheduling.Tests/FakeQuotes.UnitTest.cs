/*
 * Adds the user security lookup to the fake store; it throws.
 */
using System;

namespace ResourceScheduling.Tests
{
    internal partial class FakeQuotes
    {
        public string GetUserSecurity() { throw new NotSupportedException(); }
    }
}
