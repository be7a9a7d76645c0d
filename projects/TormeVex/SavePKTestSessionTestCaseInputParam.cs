/*
 * Wraps one settable list of PKTestSessionTestCase, which stays null until set.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class SavePKTestSessionTestCaseInputParam
    {
        public List<TormeVex.PKTestSessionTestCase> TestSessionTestCases { get; set; }

    }
}
