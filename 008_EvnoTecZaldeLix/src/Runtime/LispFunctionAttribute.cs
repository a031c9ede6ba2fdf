using System;

namespace EvnoTec.ZaldeLix.Runtime
{
    //
    // Summary:
    //     Applies to a managed method and indicates to the CUI subsystem that we want the
    //     application to register a Lisp defun command.
    [AttributeUsage(AttributeTargets.Method, AllowMultiple=true, Inherited=false)]
    public sealed class LispFunctionAttribute : Attribute, ICommandLineCallable 
    { 
        /// <summary>
        /// There are no group, flag or context menu fields. The matching properties return fixed
        /// values or the global name.
        /// </summary>
        private String m_SglobalName; 
        private String m_ShelpFileName; 
        private String m_ShelpTopic; 
        private String m_SlocalizedNameId; 
        public LispFunctionAttribute(String globalName, String localizedNameId, String helpFileName, String helpTopic) 
        { 
            m_SglobalName = globalName; 
            m_SlocalizedNameId = localizedNameId; 
            m_ShelpFileName = helpFileName; 
            m_ShelpTopic = helpTopic; 
        }
        public LispFunctionAttribute(String globalName, String localizedNameId, String helpFileName) 
        { 
            m_SglobalName = globalName; 
            m_SlocalizedNameId = localizedNameId; 
            m_ShelpFileName = helpFileName; 
            m_ShelpTopic = null; 
        }
        /// <summary>
        /// The help file and help topic stay null with this overload.
        /// </summary>
        public LispFunctionAttribute(String globalName, String localizedNameId) 
        { 
            m_SglobalName = globalName; 
            m_SlocalizedNameId = localizedNameId;
            
            m_ShelpFileName = null; 
            m_ShelpTopic = null; 
        }
        public LispFunctionAttribute(String globalName) 
        { 
            m_SglobalName = globalName; 
            m_SlocalizedNameId = null; 
            m_ShelpFileName = null; 
            m_ShelpTopic = null; 
        }
        //
        // Summary:
        //     Access to the context menu given to the object when it is called.
        public Type ContextMenuExtensionType { 
            get 
            { 
                // A Lisp function never has a context menu.
                return null; 
            } 
        }
        //
        // Summary:
        //     Access to the registered flags associated with this command.
        public CommandFlags Flags { 
            get 
            { 
                // Every Lisp function gets the Defun flag, whichever constructor was used.
                return CommandFlags.Defun; 
            } 
        }
        //
        // Summary:
        //     Access to the language-independent global name of the command.
        public String GlobalName { 
            get 
            { 
                return m_SglobalName; 
            } 
        }
        //
        // Summary:
        //     Access to the group name in which to associatiate the command.
        public String GroupName { 
            get 
            { 
                // Returns the global name, so each Lisp function is grouped under its own name.
                return m_SglobalName; 
            } 
        }
        //
        // Summary:
        //     Access to the path and filename of help associated with this command.
        public String HelpFileName { 
            get 
            { 
                return m_ShelpFileName; 
            } 
        }
        //
        // Summary:
        //     Access to the associated help topic in the help file given to the value property.
        public String HelpTopic { 
            get 
            { 
                return m_ShelpTopic; 
            } 
        }
        //
        // Summary:
        //     Access to the the ID used to look up the localized name of the command.
        public String LocalizedNameId { 
            get 
            { 
                return m_SlocalizedNameId; 
            } 
        } 
    }
}
