/*
 * Creates an instance of a type with its public static Create method when that method returns
 * exactly the type, and otherwise with the default constructor.
 */
using System; 
using System.Reflection; 

namespace EvnoTec.ZaldeLix.Runtime 
{
    internal class Factory {
        public static Object Create(Type type) {
            MethodInfo mi = type.GetMethod("Create", BindingFlags.Static | BindingFlags.Public);
            if (mi != null && mi.ReturnType == type)
                return mi.Invoke(null, null);
            return Activator.CreateInstance(type);
        }
    }
}
