// Stand-in for Polly.Contrib.Simmy (not served here): an asynchronous policy that
// runs an injected behaviour before the action it executes.
using System;
using System.Threading;
using System.Threading.Tasks;

namespace Polly.Contrib.Simmy.Behavior
{
    /// <summary>
    /// Runs the injected behaviour, if ShouldInject allows, and then runs and returns the wrapped
    /// action.
    /// </summary>
    public class AsyncInjectBehaviourPolicy : AsyncPolicy
    {
        private readonly Func<Task> _behaviour;
        private readonly double _injectionRate;
        private readonly Func<bool> _enabled;

        internal AsyncInjectBehaviourPolicy(Func<Task> behaviour, double injectionRate, Func<bool> enabled) : base((PolicyBuilder)null)
        {
            _behaviour = behaviour;
            _injectionRate = injectionRate;
            _enabled = enabled;
        }

        protected override async Task<TResult> ImplementationAsync<TResult>(Func<Context, CancellationToken, Task<TResult>> action, Context context, CancellationToken cancellationToken, bool continueOnCapturedContext)
        {
            if (MonkeyPolicy.ShouldInject(_injectionRate, _enabled))
                await _behaviour().ConfigureAwait(continueOnCapturedContext);
            return await action(context, cancellationToken).ConfigureAwait(continueOnCapturedContext);
        }
    }
}
