using System;

// The marker attributes RuleDetailsControl carries (no project holds them): they tell a reader the
// class's exception handling state and what is left to do, and change nothing at run time.
namespace Disable
{
    public enum ExceptionStatusEnum
    {
        FullyHandled
    }

    public enum ToDoEnum
    {
        IncompleteExceptionHandling
    }

    [AttributeUsage(AttributeTargets.All)]
    public sealed class ErrorOrExceptionStatusAttribute : Attribute
    {
        public ErrorOrExceptionStatusAttribute(ExceptionStatusEnum status)
        {
            Status = status;
        }

        public ExceptionStatusEnum Status { get; private set; }
    }

    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class ToDoAttribute : Attribute
    {
        public ToDoAttribute(ToDoEnum item)
        {
            Item = item;
        }

        public ToDoEnum Item { get; private set; }
    }
}
