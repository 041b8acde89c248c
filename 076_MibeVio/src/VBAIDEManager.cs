using System.Threading;
using PelviLix;
using CallaRo;
using CALMEVIA;
using GartaRa;

namespace MibeVio
{
    /// <summary>
    /// Process-wide holder of the shared script compiler. Compiles and binds go through one writer
    /// lock, so only one runs at a time.
    /// </summary>
    public class VBAIDEManager : IOTVBAScriptNotify
    {
        // ================================================
        // Properties
        // ================================================
        /// <summary>
        /// Create singleton instance
        /// </summary>
        public static VBAIDEManager Instance = new VBAIDEManager();

        /// <summary>
        /// Shared indicator library, created once when the type is first loaded.
        /// </summary>
        public static CIndicatorLibBase IndiLib = new CIndicatorLib();

        /// <summary>
        /// Null until Initialize runs. CleanupVBAFiles relies on it being set.
        /// </summary>
        public static string VBAFolder = null;

        private CIDE m_IDE;

        private ReaderWriterLockSlim m_ideLock;
        /// <summary>
        /// Lock waits give up after 30000 ms, which is 30 seconds, and throw ApplicationException
        /// instead of blocking forever.
        /// </summary>
        private const int LOCK_TIMEOUT = 30000; // in milliseconds

        // ================================================
        // Methods
        // ================================================
        /// <summary>
        /// Constructor.
        /// </summary>
        private VBAIDEManager()
        {
            m_ideLock = new ReaderWriterLockSlim();
        }

        /// <summary>
        /// Called to Initialize the VBAIDEManager object
        /// </summary>
        public void Initialize(string appPath, bool updateDelegatesAndNotifyChanges, bool disableDataArraysCache)
        {
            // Always ends in a backslash, and the paths that are added to it use forward slashes.
            // Windows accepts both.
            VBAFolder = appPath + "\\VBA\\";

            string[] references = { "\\Dlls\\VelsaNor.dll" };
            modVBA.InitializeReferences(references, references);

            // The new IDE is also put in modGlobals so other modules use the same instance.
            // VBAIDEUserData later borrows it through the IDE property.
            m_IDE = new CIDE { UpdateDelegatesAndNotifyChanges = updateDelegatesAndNotifyChanges };
            modGlobals.goIDE = m_IDE;

            bool isVBInitialized = modGlobals.goIDE.InitCompileGlobals();

            // Sets a process-wide cache flag, so it affects every user, not only this manager.
            modUtilityMain.goDataArraysCache.CacheDisabled = disableDataArraysCache;
        }

        public CIDE IDE
        {
            get { return m_IDE; }
        }

        /// <summary>
        /// Called to Terminate the VBAIDEManager object.
        /// </summary>
        public void Terminate()
        {
            // Only valid after Initialize. Every VBAIDEUserData shares this IDE, so none of them
            // can compile afterwards.
            m_IDE.Dispose();
        }

        private void CleanupVBAFiles()
        {
            try
            {
                //NOTE: Certain file objects, such as Shareds.vb and Globals.vb are left in the cache
                //      do we need to do anything about those?

                if (System.IO.File.Exists(VBAFolder + "/CompileStats.txt")) System.IO.File.Delete(VBAFolder + "/CompileStats.txt");
                // Deletes these folders recursively. Any failure is logged and swallowed so
                // startup continues.
                if (System.IO.Directory.Exists(VBAFolder + "/Temp")) System.IO.Directory.Delete(VBAFolder + "/Temp", true);
                if (System.IO.Directory.Exists(VBAFolder + "/Lists")) System.IO.Directory.Delete(VBAFolder + "/Lists", true);
            }
            catch (System.Exception e)
            {
                PelviLix.CFileLog.LogInfoEx("Failed to cleanup the VBA folder: " + e.Message);
            }
        }

        /// <summary>
        /// Compile the global file.
        /// </summary>
        public bool Compile(string appPath, enuVBACompileProject nCompileType, string sProject, bool bDebug, bool bStrict, bool bAllowPartialCompile, bool bForce, System.DateTime dKnownModified, ref string sErrorLog)
        {
            // If the lock times out, the exception is thrown before UserAppPath is swapped, so
            // there is nothing to restore.
            if (!m_ideLock.TryEnterWriteLock(LOCK_TIMEOUT))
                throw new System.ApplicationException("Compile: IDE lock timeout");

            string userAppPath = string.Empty;

            // An empty appPath keeps the current UserAppPath. Only a non-empty one is swapped in
            // for the compile and put back in the finally block.
            if (appPath != string.Empty)
            {
                userAppPath = modAppUtils.UserAppPath;
                modAppUtils.UserAppPath = appPath;
            }

            try
            {
                if (nCompileType == enuVBACompileProject.VBA_Indicators)
                {
                    string vbaPath = modAppUtils.UserAppPath + @"\VBA";

                    if (!System.IO.Directory.Exists(vbaPath))
                        System.IO.Directory.CreateDirectory(vbaPath);

                    string indicatorsPath = vbaPath + @"\Indicators";

                    if (!System.IO.Directory.Exists(indicatorsPath))
                        System.IO.Directory.CreateDirectory(indicatorsPath);

                    string[] fileArray = System.IO.Directory.GetFiles(indicatorsPath, "*.txt");
                    
                    // The indicator project gets a one-line placeholder script when the folder has
                    // no .txt files, so a project with no user indicators still has one source to
                    // compile.
                    if (fileArray == null || fileArray.Length == 0)
                    {
                        using (System.IO.StreamWriter outfile = new System.IO.StreamWriter(indicatorsPath + "\\DummyVBAIndicator_54321.txt"))
                        {
                            outfile.WriteLine("#Indicator");
                            outfile.WriteLine("return C");
                        }
                    }

                }            

                // Compile errors come back through sErrorLog and the return value. Only thrown
                // exceptions are logged and rethrown.
                return m_IDE.Compile(nCompileType, sProject, bDebug, bStrict, bAllowPartialCompile, bForce, dKnownModified, ref sErrorLog);
            }
            catch (System.Exception e)
            {
                PelviLix.CFileLog.LogInfo("VBAIDEManager.Compile", "{0} compile failed: {1}", sProject, e.ToString());
                throw;
            }
            finally
            {
                // The lock is released last, so UserAppPath is put back before another thread can
                // enter.
                if (userAppPath != string.Empty)
                    modAppUtils.UserAppPath = userAppPath;

                m_ideLock.ExitWriteLock();
            }
        }

        public CVBAFuncFloat BindVBAFloatFunction(string name)
        {
            // Binding holds the same writer lock as compiling, so a bind never overlaps a compile.
            if (!m_ideLock.TryEnterWriteLock(LOCK_TIMEOUT))
                throw new System.ApplicationException("BindVBAFloatFunction: IDE lock timeout");

            try
            {
                return new CVBAFuncFloat(name );
            }
            finally
            {
                m_ideLock.ExitWriteLock();
            }
        }

        public CVBATechnicalFormula BindVBATechnicalFormula(string name)
        {
            if (!m_ideLock.TryEnterWriteLock(LOCK_TIMEOUT))
                throw new System.ApplicationException("BindVBATechnicalFormula: IDE lock timeout");

            try
            {
                return new CVBATechnicalFormula(name);
            }
            finally
            {
                m_ideLock.ExitWriteLock();
            }
        }

        #region IOTVBAScriptNotify Implementation
        /// <summary>
        /// Both this class and VBAIDEUserData report the name "OmniScans" with Customer priority.
        /// </summary>
        public string VBAScriptNotifyName { get { return "OmniScans"; } }

        public enumNotifyPriority VBAScriptNotifyPriority { get { return enumNotifyPriority.Customer; } }

        public int VBAScriptNotifyUniqueID { get; set; }

        /// <summary>
        /// Interface function called whenever the delegates have been updated.
        /// </summary>
        /// <param name="nType">the type of VBA project that has been updated</param>
        public void DelegatesUpdated(enuVBACompileProject nType)
        {
        }

        /// <summary>
        /// Interface function called whenever a script has been updated.
        /// No need to implement again behaves same as regular Update function
        /// </summary>
        /// <param name="anType">s the type of VBA script that has been updated.</param>
        /// <param name="asProgID">Is the progID of the VBA script that has been updated.</param>
        public void VBAScriptChanged(ref enumVBAScriptType[] anType, ref string[] asProgID)
        {
        }

        /// <summary>
        /// The stupid marshaller can't handle empty arrays, so after the
        /// VBAScriptChanged interface is done on all marshalled members of the list
        /// this function is notified - no parameters are necessary because parameters
        /// for the previous function have already been saved.
        /// </summary>
        public void VBAScriptChangedFinalCall()
        {
        }

        /// <summary>
        /// Interface function called whenever a script has been Deleted.
        /// </summary>
        /// <param name="nType">the type of VBA script that has been deleted.</param>
        /// <param name="sProgID">Is the progID of the VBA script that has been deleted.</param>
        public void VBAScriptDeleted(enumVBAScriptType nType, string sProgID)
        {
        }
        #endregion IOTVBAScriptNotify Implementation
    }
}
