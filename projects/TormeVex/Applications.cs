/*
 * One installed application's record: its name, ID, install name, base path and license count,
 * with AllUsers kept as an int.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Applications
    {
        public string ApplicationName { get; set; }
        public Guid ApplicationID { get; set; }
        public string InstallName { get; set; }
        public string BasePath { get; set; }
        public int AllUsers { get; set; }
        public int NumberOfLicenses { get; set; }

    }
}
