using System;

namespace EvnoTec.ZaldeLix.Runtime
{
    //
    // Summary:
    //     This attribute can be used to declare commands in zwManaged.dll. It specifies
    //     which methods in the assembly will be exposed as commands. This removes the need
    //     to have metadata everywhere in your assembly. Name the type which contains commands:
    //     CommandClass(typeof(CommandClass1)).
    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple=true, Inherited=false)]
    public sealed class CommandClassAttribute : Attribute 
    { 
        /// <summary>
        /// Assembly-level and repeatable, and each instance names one type. A null type is skipped
        /// by the command scan.
        /// </summary>
        private Type _Ttype; 
        public CommandClassAttribute(Type name) 
        { 
            _Ttype = name; 
        }
        //
        // Summary:
        //     Access the Type object to get the type information about the command type.
        public Type Type {
            get 
            { 
                return _Ttype; 
            } 
        } 
    }
}
