/*
 * Describes an error record whose type and source can be set, while its message, error source,
 * stack trace and inner exception are read-only.
 */
using System;


namespace ZALDETIA.SchedulerNET
{
	public interface IException
	{
        ExceptionTypes ExceptionType
        {
            get;
            set;
        }
        string ExceptionSource { get; set; }
        string ErrorSource { get; }
        string ErrorMsg { get; }
		string StackTrace { get; }
        System.Exception InnerExcept { get; }
	}
}
