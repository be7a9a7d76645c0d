using System;
using System.Reflection;

namespace TormeVex.ConfiguratorAndEditor
{
    public static partial class ConfiguratorUtilities
    {
        /// <summary>The message of the error a method called by reflection threw (its TargetInvocationExceptions unwrapped).</summary>
        public static string FindMessageIgnoringTargetInvocations(Exception exception)
        {
            while (exception is TargetInvocationException && exception.InnerException != null)
                exception = exception.InnerException;
            return exception.Message;
        }

        /// <summary>A changes XML holding the error as its one message, at the Error level.</summary>
        public static string GenerateFatalErrorXml(Exception exception)
        {
            return GenerateErrorXml(string.Empty, PKConversionErrorLevelsCommonLibrary.Error, FindMessageIgnoringTargetInvocations(exception));
        }
    }
}
