// Stand-in for Visual Studio 2008's automation model (EnvDTE, CommandBars, VSLangProj, shell services),
// for running the add-in without Visual Studio. Each stand-in class has only the members the add-in
// calls; Host serves it as the interop interfaces named in its [As] attribute through one RealProxy,
// calling the class's members of the same names. A member not provided throws NotImplementedException.
using System;
using System.Collections;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;

namespace VisualStudio
{
    /// <summary>The interop interfaces a stand-in class is served as; the first is the one reflection sees.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class AsAttribute : Attribute
    {
        public readonly Type[] Types;
        public AsAttribute(params Type[] types) { Types = types; }
    }

    public sealed class Host : RealProxy, IRemotingTypeInfo
    {
        static readonly ConditionalWeakTable<object, object> proxies = new ConditionalWeakTable<object, object>();
        readonly object target;
        readonly Type[] types;

        // Mono's proxy takes the type of a later cast: TypeDescriptor sees the first interface whatever came before.
        Host(object target, Type[] types) : base(types[0]) { this.target = target; this.types = types; TypeDescriptor.AddProvider(new Provider(types[0]), GetTransparentProxy()); }

        /// <summary>The interop face of a stand-in object (one per object); other objects pass unchanged.</summary>
        public static object Wrap(object o)
        {
            if (o == null || RemotingServices.IsTransparentProxy(o)) return o;
            var a = o.GetType().GetCustomAttribute<AsAttribute>(true);
            return a == null ? o : proxies.GetValue(o, x => new Host(x, a.Types).GetTransparentProxy());
        }

        public static T Wrap<T>(object o) => (T)Wrap(o);

        /// <summary>The stand-in object behind an interop face.</summary>
        public static object Unwrap(object o) =>
            o != null && RemotingServices.IsTransparentProxy(o) && RemotingServices.GetRealProxy(o) is Host h ? h.target : o;

        public string TypeName { get => types[0].FullName; set { } }

        // Interfaces declared again elsewhere (the add-in's own ComImports) are matched by their IID (event
        // interfaces and others without one have an empty GUID, which matches nothing).
        public bool CanCastTo(Type t, object o) =>
            t.IsInstanceOfType(target) || types.Any(x => t.IsAssignableFrom(x) || t.IsInterface && x.IsInterface && t.GUID == x.GUID && t.GUID != Guid.Empty);

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            var args = call.Args.ToArray();
            try
            {
                object r = Call(call.MethodName, args);
                if (!RemotingServices.IsTransparentProxy(r) && r is IEnumerator e) r = new Enumerator(e);
                return new ReturnMessage(Wrap(r), args.Select(Wrap).ToArray(), args.Length, call.LogicalCallContext, call);
            }
            catch (TargetInvocationException ex) { return new ReturnMessage(ex.InnerException, call); }
            catch (Exception ex) { return new ReturnMessage(ex, call); }
        }

        object Call(string name, object[] args)
        {
            var t = target.GetType();
            const BindingFlags F = BindingFlags.Public | BindingFlags.Instance;
            if (name.StartsWith("add_") || name.StartsWith("remove_"))
            {
                var ev = t.GetEvent(name.Substring(name.IndexOf('_') + 1), F);
                if (ev != null) { (name[0] == 'a' ? ev.GetAddMethod() : ev.GetRemoveMethod()).Invoke(target, args); return null; }
            }
            if (name.StartsWith("get_") || name.StartsWith("set_"))
            {
                bool set = name[0] == 's';
                var p = t.GetProperties(F).FirstOrDefault(x => x.Name == name.Substring(4) && x.GetIndexParameters().Length == args.Length - (set ? 1 : 0));
                if (p != null)
                {
                    if (!set) return p.GetValue(target, Fit(args, p.GetIndexParameters()));
                    p.SetValue(target, Fit(args[args.Length - 1], p.PropertyType), Fit(args.Take(args.Length - 1).ToArray(), p.GetIndexParameters()));
                    return null;
                }
                if (!set) name = name.Substring(4);
            }
            var m = t.GetMethods(F).FirstOrDefault(x => x.Name == name && x.GetParameters().Length == args.Length);
            if (m == null) throw new NotImplementedException(types[0].Name + "." + name);
            var ps = m.GetParameters();
            for (int i = 0; i < args.Length; i++)
                if (args[i] is Missing) args[i] = ps[i].HasDefaultValue ? ps[i].DefaultValue : null;
                else args[i] = Fit(args[i], ps[i].ParameterType.IsByRef ? ps[i].ParameterType.GetElementType() : ps[i].ParameterType);
            return m.Invoke(target, args);
        }

        static object[] Fit(object[] args, ParameterInfo[] ps) => args.Select((a, i) => Fit(a, ps[i].ParameterType)).ToArray();

        // A stand-in object handed back goes in as itself, unless the member takes the interop face.
        static object Fit(object arg, Type type) =>
            arg == null ? (type.IsValueType ? Activator.CreateInstance(type) : null) : type.IsInstanceOfType(Unwrap(arg)) ? Unwrap(arg) : arg;

        sealed class Provider : TypeDescriptionProvider
        {
            readonly Type type;
            public Provider(Type type) : base(TypeDescriptor.GetProvider(type)) { this.type = type; }
            public override ICustomTypeDescriptor GetTypeDescriptor(Type objectType, object instance) => base.GetTypeDescriptor(type, instance);
        }

        sealed class Enumerator : IEnumerator
        {
            readonly IEnumerator e;
            public Enumerator(IEnumerator e) { this.e = e; }
            public object Current => Wrap(e.Current);
            public bool MoveNext() => e.MoveNext();
            public void Reset() => e.Reset();
        }
    }
}
