/*
 * One named SQL parameter, typed by SqlDbType, whose Value is always a Guid.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class SqlParameterInfo
    {
        public System.Guid Value { get; set; }

        public System.Data.SqlDbType Type { get; set; }
        public string Name { get; set; }


    }
}
