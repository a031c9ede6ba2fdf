/*
 * Attribute that tags a class, once and without passing to subclasses, with a section name string
 * fixed at construction and read back through Name.
 */
using System;

namespace EvnoTec.ZaldeLix.ApplicationServices {
    [AttributeUsage(AttributeTargets.Class , AllowMultiple = false , Inherited = false)]
    public sealed class ConfigurationSectionNameAttribute : Attribute {
        public ConfigurationSectionNameAttribute(String name) {
            mName = name;
        }

        public String Name {
            get {
                return mName;
            }
        }
        private String mName;
    }
}
