using System;

namespace EvnoTec.ZaldeLix.Runtime
{
    //
    // Summary:
    //     Applies to a managed method and indicates to the CUI subsystem that we want the
    //     application to register a global command.
    [AttributeUsage(AttributeTargets.Method, AllowMultiple=true, Inherited=false)]
    public sealed class CommandMethodAttribute : Attribute, ICommandLineCallable 
    { 
        private Type m_TcontextMenuExtensionType; 
        private CommandFlags m_CFflags; 
        private String m_SglobalName; 
        private String m_SgroupName; 
        private String m_ShelpFileName; 
        private String m_ShelpTopic; 
        private String m_SlocalizedNameId; 
        /// <summary>
        /// Each constructor fills in the values it takes and sets every other field to null. Only
        /// the single-name form also fixes the flags, to Modal.
        /// </summary>
        public CommandMethodAttribute(String groupName, String globalName, String localizedNameId, CommandFlags flags, Type contextMenuExtensionType, String helpFileName, String helpTopic) 
        { 
            m_SgroupName = groupName;
            m_SglobalName = globalName; 
            m_SlocalizedNameId = localizedNameId; 
            m_CFflags = flags; 
            m_TcontextMenuExtensionType = contextMenuExtensionType; 
            m_ShelpFileName = helpFileName; 
            m_ShelpTopic = helpTopic; 
        }
        /// <summary>
        /// Takes a context menu type without help, so both help fields stay null.
        /// </summary>
        public CommandMethodAttribute(String groupName, String globalName, String localizedNameId, CommandFlags flags, Type contextMenuExtensionType) 
        { 
            m_SgroupName = groupName; 
            m_SglobalName = globalName; 
            m_SlocalizedNameId = localizedNameId; 
            m_CFflags = flags; 
            m_TcontextMenuExtensionType = contextMenuExtensionType; 
            m_ShelpFileName = null; 
            m_ShelpTopic = null; 
        }
        /// <summary>
        /// The final string here is the help topic, not a help file name; HelpFileName stays null
        /// with this overload.
        /// </summary>
        public CommandMethodAttribute(String groupName, String globalName, String localizedNameId, CommandFlags flags, String helpTopic) 
        { 
            m_SgroupName = groupName; 
            m_SglobalName = globalName; 
            m_SlocalizedNameId = localizedNameId; 
            m_CFflags = flags; 
            m_TcontextMenuExtensionType = null; 
            m_ShelpFileName = null; 
            m_ShelpTopic = helpTopic; 
        }
        public CommandMethodAttribute(String groupName, String globalName, String localizedNameId, CommandFlags flags) 
        { 
            m_SgroupName = groupName; 
            m_SglobalName = globalName; 
            m_SlocalizedNameId = localizedNameId; 
            m_CFflags = flags; 
            m_TcontextMenuExtensionType = null; 
            m_ShelpFileName = null; 
            m_ShelpTopic = null; 
        }
        /// <summary>
        /// Without a localized name ID, LocalizedNameId returns null.
        /// </summary>
        public CommandMethodAttribute(String groupName, String globalName, CommandFlags flags) 
        { 
            m_SgroupName = groupName; 
            m_SglobalName = globalName; 
            m_SlocalizedNameId = null; 
            m_CFflags = flags; 
            m_TcontextMenuExtensionType = null; 
            m_ShelpFileName = null; 
            m_ShelpTopic = null; 
        }
        /// <summary>
        /// No group name, so GroupName returns null here and with the single-name form.
        /// </summary>
        public CommandMethodAttribute(String globalName, CommandFlags flags) 
        { 
            m_SgroupName = null; 
            m_SglobalName = globalName; 
            m_SlocalizedNameId = null; 
            m_CFflags = flags; 
            m_TcontextMenuExtensionType = null; 
            m_ShelpFileName = null; 
            m_ShelpTopic = null; 
        }
        /// <summary>
        /// With only a global name, the command is registered as Modal, with no group, localized
        /// name, context menu or help.
        /// </summary>
        public CommandMethodAttribute(String globalName) 
        { 
            m_SgroupName = null; 
            m_SglobalName = globalName; 
            m_SlocalizedNameId = null; 
            m_CFflags = CommandFlags.Modal; 
            m_TcontextMenuExtensionType = null; 
            m_ShelpFileName = null; 
            m_ShelpTopic = null; 
        }
        //
        // Summary:
        //     Access to the context menu given to the object when it is called.
        public Type ContextMenuExtensionType { 
            get 
            { 
                return m_TcontextMenuExtensionType; 
            } 
        }
        //
        // Summary:
        //     Access to the registered flags associated with this command.
        public CommandFlags Flags { 
            get 
            { 
                return m_CFflags; 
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
                return m_SgroupName; 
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
