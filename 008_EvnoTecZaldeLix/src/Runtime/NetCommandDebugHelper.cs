/*
 * Process-wide registry that maps upper-cased command names to invoker delegates, so a command can
 * be run by name in any casing. Execute calls the delegate as a CommandInvokeHandler when it is
 * one and otherwise as a LispInvokeHandler; unknown names do nothing.
 */
using System;
using System.Collections.Generic;

namespace EvnoTec.ZaldeLix.Runtime
{
    public class NetCommandDebugHelper
    {
        private static Dictionary<string,Delegate> mCommandMapper=new Dictionary<string,Delegate>();

        public static void AddCommand(string cmdName, System.Delegate invoker)
        {
            // Dictionary.Add throws ArgumentException when a name differing only in case has
            // already been added.
            mCommandMapper.Add(cmdName.ToUpper(), invoker);
        }
        public static void Execute(string cmdName)
        {
            // The name is looked up upper-case, as it is stored; unknown names are ignored.
            cmdName = cmdName.ToUpper();
            if (mCommandMapper.ContainsKey(cmdName) )
            {
                if (mCommandMapper[cmdName] is CommandInvokeHandler)
                    (mCommandMapper[cmdName] as CommandInvokeHandler).Invoke();
                else
                    (mCommandMapper[cmdName] as LispInvokeHandler).Invoke();
            }

        }
        public static List<string> GetAllCmdNames()
        {
            List<string> lst = new List<string>();
            // Returns a new list, so callers can change it without touching the registry.
            lst.AddRange(mCommandMapper.Keys);
            return lst;
        }
        public static List<string> GetCustomCmdNames()
        {
            List<string> lst = new List<string>();
            foreach (string key in mCommandMapper.Keys)
            {
                // Leaves out these three names, so only the remaining registrations are listed.
                if (key == "LAYERBROWSER" || key == "SMARTSEL" || key== "WINFORMDEBUGHELPER")
                {
                    continue;
                }
                lst.Add(key);
            }
            return lst;
        }
    }
}
