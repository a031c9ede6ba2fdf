using System;
using System.Collections.Generic;
using System.Reflection;
using System.Resources;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.Runtime
{
    internal partial class CommandClass
    {
        protected partial class CommandProxy
        {
            // invoke the Lisp function
            private int invokeLispMethod()
            {
                try
                {
                    mCmdClass.Invoke(mMethodInfo, true);
                    return 5100;
                }
                catch (System.Exception)
                {
                    return -5001;
                }
            }
        }

        /// <summary>
        /// Registers one command or Lisp function of a method with the host: commands under their
        /// group, Lisp functions by name and function number.
        /// </summary>
        public unsafe void AddCommand(ICommandLineCallable ca, MethodInfo mi)
        {
            bool isLisp = (ca.Flags & CommandFlags.Defun) != 0;
            string global = ca.GlobalName;
            string local = LocalName(ca, mi) ?? global;
            CommandProxy proxy = new CommandProxy(this, global, local, mi, isLisp);
            mCmdProxies.Add(proxy);
            fixed (char* g = global, l = local)
            {
                if (isLisp)
                {
                    Module1.zcedDefun(g, proxy.funcNumber());
                    Module1.zcedRegFunc(proxy.funcAddr(), proxy.funcNumber());
                }
                else
                {
                    string group = ca.GroupName ?? mi.DeclaringType.Assembly.GetName().Name;
                    if (!mCmdGroups.Contains(group))
                        mCmdGroups.Add(group);
                    fixed (char* grp = group)
                        Module1.zcedRegCmdsAddCommand(grp, g, l, (int)ca.Flags, proxy.funcAddr());
                }
            }
            try
            {
                NetCommandDebugHelper.AddCommand(global, proxy.managedDelegate());
            }
            catch (ArgumentException)
            {
                // Another plug-in already gave the debug table a command of this name.
            }
        }

        /// <summary>The localized name from the declaring assembly's resources, when the command names one.</summary>
        private static string LocalName(ICommandLineCallable ca, MethodInfo mi)
        {
            if (string.IsNullOrEmpty(ca.LocalizedNameId))
                return null;
            try
            {
                return new ResourceManager(mi.DeclaringType).GetString(ca.LocalizedNameId);
            }
            catch (MissingManifestResourceException)
            {
                return null;
            }
        }

        /// <summary>Defines the Lisp functions again, as a new document needs them.</summary>
        public unsafe void ReDefunEx()
        {
            foreach (CommandProxy proxy in mCmdProxies)
            {
                if (proxy.funcNumber() >= 0)
                {
                    fixed (char* g = proxy.globalName())
                        Module1.zcedDefun(g, proxy.funcNumber());
                }
            }
        }

        /// <summary>Takes every command group and Lisp function of this class out of the host.</summary>
        private unsafe void Cleanup()
        {
            foreach (string group in mCmdGroups)
            {
                fixed (char* g = group)
                    Module1.zcedRegCmdsRemoveGroup(g);
            }
            foreach (CommandProxy proxy in mCmdProxies)
            {
                if (proxy.funcNumber() >= 0)
                {
                    fixed (char* g = proxy.globalName())
                        Module1.zcedUndef(g, proxy.funcNumber());
                }
            }
            mCmdGroups.Clear();
            mCmdProxies.Clear();
        }

        /// <summary>
        /// Calls the command method on the target. A Lisp function gets the host's arguments and
        /// hands its value back to the host. An exception the method throws is reported on the
        /// command line, through the filter, before it leaves.
        /// </summary>
        protected void InvokeHelperWithExceptionFilter(MethodInfo mi, object target, bool bLispFunction)
        {
            try
            {
                if (bLispFunction)
                    InvokeLisp(mi, target);
                else
                    mi.Invoke(target, null);
            }
            catch (System.Exception e) when (Report(mi, e))
            {
            }
        }

        private static unsafe bool Report(MethodInfo mi, System.Exception e)
        {
            System.Exception inner = e is TargetInvocationException && e.InnerException != null ? e.InnerException : e;
            string text = "\n" + inner.GetType().FullName + ": " + inner.Message + " (in " + mi.DeclaringType.Name + "." + mi.Name + ")\n";
            fixed (char* t = text)
                Module1.zcutPrintf(t);
            return false;
        }

        private static unsafe void InvokeLisp(MethodInfo mi, object target)
        {
            ResultBuffer args = ResultBuffer.Create((IntPtr)Module1.zcedGetArgs(), false);
            object[] parameters = mi.GetParameters().Length == 0 ? null : new object[] { args };
            Type t = mi.ReturnType;
            object result;
            if (parameters != null && t == typeof(double))
                result = ((LispHandlerDouble)Delegate.CreateDelegate(typeof(LispHandlerDouble), target, mi))(args);
            else if (parameters != null && t == typeof(int))
                result = ((LispHandlerInt32)Delegate.CreateDelegate(typeof(LispHandlerInt32), target, mi))(args);
            else if (parameters != null && t == typeof(bool))
                result = ((LispHandlerBoolean)Delegate.CreateDelegate(typeof(LispHandlerBoolean), target, mi))(args);
            else if (parameters != null && t == typeof(void))
            {
                ((LispHandlerVoid)Delegate.CreateDelegate(typeof(LispHandlerVoid), target, mi))(args);
                Module1.zcedRetVoid();
                return;
            }
            else
                result = mi.Invoke(target, parameters);
            ReturnToLisp(result);
        }

        /// <summary>Hands a method's value to the host as the Lisp value it stands for.</summary>
        private static unsafe void ReturnToLisp(object result)
        {
            if (result == null || (result is bool && !(bool)result))
            {
                Module1.zcedRetNil();
                return;
            }
            if (result is bool)
            {
                Module1.zcedRetT();
                return;
            }
            TypedValue[] values;
            if (result is ResultBuffer rb)
                values = rb.AsArray();
            else if (result is TypedValue tv)
                values = new[] { tv };
            else if (result is double || result is float)
                values = new[] { new TypedValue((int)LispDataType.Double, Convert.ToDouble(result)) };
            else if (result is short)
                values = new[] { new TypedValue((int)LispDataType.Int16, result) };
            else if (result is int)
                values = new[] { new TypedValue((int)LispDataType.Int32, result) };
            else if (result is Point3d)
                values = new[] { new TypedValue((int)LispDataType.Point3d, result) };
            else if (result is Point2d)
                values = new[] { new TypedValue((int)LispDataType.Point2d, result) };
            else if (result is ObjectId)
                values = new[] { new TypedValue((int)LispDataType.ObjectId, result) };
            else
                values = new[] { new TypedValue((int)LispDataType.Text, result.ToString()) };
            if (values.Length == 0)
            {
                Module1.zcedRetNil();
                return;
            }
            IntPtr buffer = Marshaler.TypedValuesToResbuf(values);
            try
            {
                Module1.zcedRetVal((resbuf*)buffer);
            }
            finally
            {
                Marshaler.FreeResbuf(buffer);
            }
        }
    }

    /// <summary>
    /// Loads an assembly file and registers the commands of its command classes with the host.
    /// </summary>
    public sealed class ExtensionLoader
    {
        private ExtensionLoader()
        {
        }

        public static void Load(string fileName)
        {
            Assembly assembly = Assembly.LoadFrom(fileName);
            // An assembly that was already loaded raises no load event, so it is processed here;
            // processing twice registers nothing twice.
            EvnoTec.ZaldeLix.ApplicationServices.ExtensionLoader.ProcessAssembly(assembly);
        }
    }
}
