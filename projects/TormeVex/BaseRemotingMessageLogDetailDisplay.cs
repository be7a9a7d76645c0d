/*
 * A remoting log detail entry with its type and time; DetailData is created with the object and
 * cannot be replaced.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class BaseRemotingMessageLogDetailDisplay
    {
        public RemotingMessageLogDetailData DetailData { get; } = new RemotingMessageLogDetailData();

        public RemotingMessageLogTypes RemotingMessageLogType { get; set; }


        public DateTime EntryTime { get; set; }

    }
}
