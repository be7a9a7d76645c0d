// Stand-in for Polly.Contrib.Simmy (not served here): a synchronous policy that
// runs an injected behaviour before the action it executes.
using System;
using System.Threading;

namespace Polly.Contrib.Simmy.Behavior
{
    public class InjectBehaviourPolicy : Policy
    {
        private readonly Action _behaviour;
        private readonly double _injectionRate;
        private readonly Func<bool> _enabled;

        internal InjectBehaviourPolicy(Action behaviour, double injectionRate, Func<bool> enabled) : base((PolicyBuilder)null)
        {
            _behaviour = behaviour;
            _injectionRate = injectionRate;
            _enabled = enabled;
        }

        protected override TResult Implementation<TResult>(Func<Context, CancellationToken, TResult> action, Context context, CancellationToken cancellationToken)
        {
            if (MonkeyPolicy.ShouldInject(_injectionRate, _enabled))
                _behaviour();
            return action(context, cancellationToken);
        }
    }
}
