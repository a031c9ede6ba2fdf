using System;
using System.Collections.Generic;
using System.Reflection;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.ApplicationServices {
    //
    // Summary:
    //     Extension loader object. Used for automatical reregistration and unregistration
    //     of commands associated with a dynamically loaded assembly.
    internal sealed class ExtensionLoader {
        private ExtensionLoader() {

        }
        //
        // Summary:
        //     Checks to see if the specified Assembly has a reference to the this assembly.
        //
        // Parameters:
        //   assembly:
        //     The checked assembly object.
        //
        //   referencedAssembly:
        //     This is ZwManaged.dll, which we'll look for references to.
        //
        // Returns:
        //     If the specified assembly has a reference to the referenced assembly,
        //     returns true; otherwise returns false.
        public static Boolean HasReferenceTo(Assembly assembly, Assembly referencedAssembly) {
            // Matched by simple name only, ignoring case, version and public key token. For
            // example, a reference to ZWMANAGED matches an assembly named ZwManaged.
            String assemblyName = referencedAssembly.GetName().Name;
            AssemblyName[] rfAssemblies = assembly.GetReferencedAssemblies();
            for (int i = 0; i < rfAssemblies.Length; i++) {
                if (String.Compare(rfAssemblies[i].Name, assemblyName, true /*case-insensitive*/) == 0)
                    return true;
            }
            return false;
        }
        //
        // Summary:
        //     Internal method used to initialize the extension loader.
        public static void Initialize() {
            // Only assemblies loaded after this subscription are seen. Assemblies that are already
            // loaded must be passed to ProcessAssembly directly.
            AppDomain.CurrentDomain.AssemblyLoad +=
                new AssemblyLoadEventHandler(OnAssemblyLoad);
            Application.registerExtendedTabs();
        }
        //
        // Summary:
        //     Loads the given file through the runtime extension loader.
        //
        // Parameters:
        //   fileName:
        //     A System.String containing the fully qualified filename to check for user defined
        //     commands.
        public static void Load(String fileName) {
            EvnoTec.ZaldeLix.Runtime.ExtensionLoader.Load(fileName);
        }
        //
        // Summary:
        //     Callback for AssemblyLoad event. Checks this assemblies to see if there is a reference
        //     to the current ZwManaged assembly.
        //
        // Parameters:
        //   sender:
        //     System.Object that fired the event.
        //
        //   e:
        //     System.AssemblyLoadEventArgs containing the assembly information.
        public static void OnAssemblyLoad(Object sender, AssemblyLoadEventArgs e) {
            ProcessAssembly(e.LoadedAssembly);
        }
        //
        // Summary:
        //     Processes an assembly, performing command registration if necessary.
        //
        // Parameters:
        //   assembly:
        //     The assembly to process.
        public static void ProcessAssembly(Assembly assembly) {
            // Any exception leaves the assembly unregistered without reporting it, so one failing
            // plug-in does not break the load event.
            try {
                // An assembly already in the dictionary is skipped, so its commands are not
                // registered twice. Assemblies whose scan found no command are not stored and
                // would be scanned again.
                if (!mExtensionLoader.ContainsKey(assembly)) {
                    AssemblyName rfAssemblyName = assembly.GetName();
                    // Only assemblies that reference this one can use its attributes, so all
                    // others are skipped before any reflection over their types.
                    if (HasReferenceTo(assembly, Assembly.GetExecutingAssembly())) {
                        try {
                            // Location is empty for assemblies loaded without a file, for example
                            // from a byte array.
                            if (!String.IsNullOrEmpty(assembly.Location))
                                OnBeforeLoad(rfAssemblyName);
                        }
                        catch (NotSupportedException) {
                            //Continue on if this assembly is dynamically created.
                        }
                        ZALDELIXApplicationHolder zwApp = new ZALDELIXApplicationHolder();
                        if (zwApp.Initialize(assembly))
                            mExtensionLoader.Add(assembly, zwApp);
                    }
                }
            }
            catch (System.Exception) {
                // ignore this assembly
            }
        }
        //
        // Summary:
        //     Reregisters the commands of every command extension assembly loaded.
        public static void ReregCmd() {
            foreach (ZALDELIXApplicationHolder zwApp in mExtensionLoader.Values) {
                zwApp.ReregCmd();
            }
        }
        //
        // Summary:
        //     This method manually unloads all the EvnoTec.ZaldeLix commands for every EvnoTec.ZaldeLix
        //     command extension assembly loaded in EvnoTec.ZaldeLix.
        public static void Terminate() {
            // Disposes every holder, then empties the dictionary, so ProcessAssembly treats every
            // assembly as unseen again.
            foreach (IDisposable zwApp in mExtensionLoader.Values) {
                if (zwApp != null)
                    zwApp.Dispose();
            }
            mExtensionLoader.Clear();
        }

        public static void OnBeforeLoad(AssemblyName aname) {
            
        }

        /// <summary>
        /// Keyed by the loaded assembly. It holds only assemblies whose scan found at least one
        /// command.
        /// </summary>
        private static Dictionary<Assembly, ZALDELIXApplicationHolder> mExtensionLoader = new Dictionary<Assembly, ZALDELIXApplicationHolder>();
    }
}
