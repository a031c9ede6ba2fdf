/*
 * Collects the command methods of one assembly and keeps the command classes that register them,
 * so they can be registered again or disposed together. Initialize must run first, since it
 * creates the list that the other methods walk. The types come from the assembly's CommandClass
 * attributes when it has any, and otherwise from all of its exported types. The static command
 * methods of every type share one CommandClass, while each type with instance command methods gets
 * its own PerDocumentCommandClass.
 */
using System; 
using System.Collections.Generic; 
using System.Reflection; 
using EvnoTec.ZaldeLix.Runtime; 

namespace EvnoTec.ZaldeLix.ApplicationServices 
{
    internal class ZALDELIXApplicationHolder : IDisposable 
    {
        /// <summary>
        /// Null until Initialize runs, so ReregCmd or Dispose on a holder that was never
        /// initialized throws a NullReferenceException in its foreach.
        /// </summary>
        private List<CommandClass> mCmdClasses; 
        public ZALDELIXApplicationHolder() 
        { 
        }
        
        private void DisposeCommandClasses() 
        { 
            foreach (IDisposable obj in mCmdClasses) 
            { 
                if (obj != null) 
                obj.Dispose(); 
            } 
        } 
        
        public Boolean Initialize(Assembly assembly) 
        { 
            mCmdClasses = new List<CommandClass>(); 
            Object [] objs; 
            objs = assembly.GetCustomAttributes(typeof(CommandClassAttribute), false); 
            Type [] objTypes;
            int nTypes = objs.Length; 
            if (nTypes != 0 ) 
            { 
                objTypes = new Type[nTypes]; 
                for ( int i = 0; i < nTypes; ++i ) 
                { 
                    CommandClassAttribute cca = (CommandClassAttribute)(objs[i]); 
                    // A null Type taken from an attribute is kept in the array and later skipped
                    // by the null check.
                    objTypes[i] = (cca != null) ? cca.Type : null; 
                } 
            } 
            else  
            { 
                objTypes = assembly.GetExportedTypes(); 
            } 
            CommandClass scc = null;
            for ( int i = 0; i < objTypes.Length; ++i ) 
            {
                PerDocumentCommandClass pdcc = null; 
                
                if ( objTypes[i] == null ) 
                {
                    continue;
                }
                MethodInfo [] methods = objTypes[i].GetMethods(); 
                for ( int m = 0; m < methods.Length; m++ ) 
                { 
                    // Any attribute that implements ICommandLineCallable counts, so command and
                    // Lisp function attributes are gathered alike. A method with two such
                    // attributes is added twice, once per attribute.
                    Object [] attrs = methods[m].GetCustomAttributes( typeof(ICommandLineCallable), false );
                     
                    if ( attrs.Length >= 1 ) 
                    { 
                        CommandClass myCmdHolder;
                        if ( methods[m].IsStatic ) 
                        { 
                            if ( scc == null )
                            { 
                                scc = new CommandClass(); 
                            } 
                            myCmdHolder = scc; 
                        } 
                        else 
                        { 
                            if ( pdcc == null ) 
                            {
                                pdcc = new PerDocumentCommandClass(); 
                            } 
                            myCmdHolder = pdcc; 
                        } 
                        for ( int j = 0; j < attrs.Length; j++ ) 
                        { 
                            myCmdHolder.AddCommand( (ICommandLineCallable)attrs[ j ], methods[ m ] ); 
                        } 
                    } 
                } 
                if ( pdcc != null ) 
                { 
                    mCmdClasses.Add( pdcc ); 
                }
            }
            // Handle static commands 
            if ( scc != null ) 
            { 
                // The shared static holder is added last, after every per-type holder.
                mCmdClasses.Add( scc ); 
            }
            // Returns false when no command was found, for example in an assembly with no tagged
            // methods; ExtensionLoader then does not keep this holder.
            return ( mCmdClasses.Count <= 0 ) ? false : true; 
        } 

        public void ReregCmd() 
        { 
            foreach ( CommandClass cc in mCmdClasses ) 
            { 
                cc.ReDefunEx(); 
            } 
        } 
        
        /// <summary>
        /// Only the disposing path releases the command classes; this class has no finalizer, so
        /// nothing calls it with false.
        /// </summary>
        protected virtual void Dispose(Boolean disposing) 
        { 
            if ( disposing ) 
            { 
                DisposeCommandClasses(); 
            } 
        } 
        
        public void Dispose() 
        { 
            Dispose(true); 
            GC.SuppressFinalize(this); 
        } 
    }
}
