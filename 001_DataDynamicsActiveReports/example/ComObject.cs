// The host's COM objects: a plain C# object seen through the automation interfaces (EnvDTE, the shell) it stands behind.
// A call on the interface goes to the object's public member of the same name (property accessors as get_X/set_X);
// a member the object lacks throws NotImplementedException, as the host does only what the package calls.
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;

namespace DataDynamicsActiveReports.Example
{
    public class ComObject : RealProxy, IRemotingTypeInfo
    {
        private readonly object target;
        private readonly Type[] types;

        private ComObject(object target, Type[] types) : base(typeof(MarshalByRefObject)) { this.target = target; this.types = types; }

        public static T As<T>(object target, params Type[] more)
        {
            return (T)new ComObject(target, new[] { typeof(T) }.Concat(more).ToArray()).GetTransparentProxy();
        }

        public string TypeName { get; set; }
        public bool CanCastTo(Type fromType, object o) { return types.Any(t => fromType.IsAssignableFrom(t)); }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            object[] args = call.Args;
            MethodInfo method = target.GetType().GetMethods().FirstOrDefault(m => m.Name == call.MethodName && m.GetParameters().Length == args.Length);
            if (method == null)
                return new ReturnMessage(new NotImplementedException(target.GetType().Name + "." + call.MethodName), call);
            try
            {
                object result = method.Invoke(target, args);
                return new ReturnMessage(result, args, args.Length, call.LogicalCallContext, call);
            }
            catch (TargetInvocationException ex)
            {
                return new ReturnMessage(ex.InnerException, call);
            }
        }
    }
}
