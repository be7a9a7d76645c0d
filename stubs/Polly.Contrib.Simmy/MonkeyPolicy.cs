// Stand-in for Polly.Contrib.Simmy (not served here): the members that
// FENMERO.ParadigmSqlRetry's chaos tests call, over Polly 7 policies.
using System;
using System.Threading.Tasks;
using Polly.Contrib.Simmy.Behavior;

namespace Polly.Contrib.Simmy
{
    /// <summary>Creates chaos policies that inject a behaviour before the executed action.</summary>
    public static class MonkeyPolicy
    {
        /// <summary>Runs behaviour before the action at the given rate (0 to 1) while enabled returns true.</summary>
        public static InjectBehaviourPolicy InjectBehaviour(Action behaviour, double injectionRate, Func<bool> enabled)
            => new InjectBehaviourPolicy(behaviour, injectionRate, enabled);

        /// <summary>Asynchronous form of <see cref="InjectBehaviour"/>.</summary>
        public static AsyncInjectBehaviourPolicy InjectBehaviourAsync(Func<Task> behaviour, double injectionRate, Func<bool> enabled)
            => new AsyncInjectBehaviourPolicy(behaviour, injectionRate, enabled);

        private static readonly Random s_random = new Random();

        internal static bool ShouldInject(double injectionRate, Func<bool> enabled)
        {
            if (!enabled())
                return false;
            lock (s_random)
                return s_random.NextDouble() < injectionRate;
        }
    }
}
