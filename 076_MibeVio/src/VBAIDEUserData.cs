using System;
using System.Threading;
using CallaRo;
using CALMEVIA;
using PelviLix;
using System.IO;

namespace MibeVio
{
    /// <summary>
    /// Per-user view of the shared IDE. It keeps the user's folder and swaps the global UserAppPath
    /// to it while compiling, binding or saving.
    /// </summary>
    public class VBAIDEUserData : IOTVBAScriptNotify
    {
        // ================================================
        // Fields
        // ================================================
        private int m_userKey;

        private string m_userAppPath;

        private string m_vbaFolder;

        private CIDE m_IDE;

        /// <summary>
        /// This lock is shared by all instances, so users of the shared IDE are serialised against
        /// each other. It does not serialise them against VBAIDEManager.
        /// </summary>
        private static ReaderWriterLockSlim m_ideLock = new ReaderWriterLockSlim();
        private const int LOCK_TIMEOUT = 30000; // in milliseconds
        

        private CIndicatorLibBase m_indiLib = new GartaRa.CIndicatorLib();

        private DateTime m_dateCreated;

        // ================================================
        // Methods
        // ================================================
        /// <summary>
        /// Constructor.
        /// </summary>
        public VBAIDEUserData()
        {
            // Local time of creation. It can be used to age out cached entries.
            m_dateCreated = DateTime.Now;
        }

        public DateTime DateCreated { get { return m_dateCreated; } }

        /// <summary>
        /// Called to Initialize the VBAIDEUserData object
        /// </summary>
        public void Initialize(int userKey, string userAppPath)
        {
            m_userKey = userKey;
            m_userAppPath = userAppPath;
            // Holds the folder path with a trailing backslash. Paths built from it add names
            // without a leading separator.
            m_vbaFolder = userAppPath + @"\VBA\";

            if (!System.IO.Directory.Exists(m_vbaFolder))
                System.IO.Directory.CreateDirectory(m_vbaFolder);

            // Only the references are set here. The IDE comes from VBAIDEManager, which must be
            // initialised first or m_IDE will be null.
            string[] references = { "\\Dlls\\NDSLanguage.dll" };
            modVBA.InitializeReferences(references, references);

            // Get global user lock before setting modAppUtils.UserAppPath
            if (!m_ideLock.TryEnterWriteLock(LOCK_TIMEOUT))
                throw new System.ApplicationException("Initialize: IDE lock timeout");

            string originalAppPath = modAppUtils.UserAppPath;
            try
            {
                // The cleanup below must run against this user's path. The finally block restores
                // the previous global path.
                modAppUtils.UserAppPath = m_userAppPath;

                m_IDE = VBAIDEManager.Instance.IDE; // NEW to use shared IDes

                CleanupVBAFiles();
            }
            finally
            {
                modAppUtils.UserAppPath = originalAppPath;
                m_ideLock.ExitWriteLock();
            }
        }

        /// <summary>
        /// Called to Terminate the VBAIDEUserData object.
        /// </summary>
        public void Terminate()
        {
            // No longer unloading/uncompiling the dlls to avoid potential
            // thread syncronization issues.
        }

        private void CleanupVBAFiles()
        {
            try        
            {
                //NOTE: Certain file objects, such as Shareds.vb and Globals.vb are left in the cache
                //      do we need to do anything about those?
            
                if (System.IO.File.Exists(m_vbaFolder + "/CompileStats.txt")) System.IO.File.Delete(m_vbaFolder + "/CompileStats.txt");
                if (System.IO.Directory.Exists(m_vbaFolder + "/Temp")) System.IO.Directory.Delete(m_vbaFolder + "/Temp", true);
                if (System.IO.Directory.Exists(m_vbaFolder + "/Lists")) System.IO.Directory.Delete(m_vbaFolder + "/Lists", true);
                // Unlike the shared cleanup, this also clears saved Strategies scripts, which
                // SaveVBAFunctionBool and SaveVBAFunctionFloat recreate.
                if (System.IO.Directory.Exists(m_vbaFolder + "/Strategies")) System.IO.Directory.Delete(m_vbaFolder + "/Strategies", true);
            }
            catch (System.Exception e) 
            {
                PelviLix.CFileLog.LogInfoEx("Failed to cleanup the VBA folder: " + e.Message);
            }
        }

        /// <summary>
        /// Compile the global file.
        /// </summary>
        public bool Compile(enuVBACompileProject nCompileType, string sProject, bool bDebug, bool bStrict, bool bAllowPartialCompile, bool bForce, System.DateTime dKnownModified, ref string sErrorLog)
        {
            if (!m_ideLock.TryEnterWriteLock(LOCK_TIMEOUT))
                throw new System.ApplicationException("Compile: IDE lock timeout");

            // Reads the global path only after the lock is held, and restores it before releasing
            // the lock.
            string originalAppPath = modAppUtils.UserAppPath;
            modAppUtils.UserAppPath = m_userAppPath;
            
            try
            {
                if (nCompileType == enuVBACompileProject.VBA_Indicators)
                {
                    string indicatorsPath = m_vbaFolder + "Indicators";

                    if (!Directory.Exists(indicatorsPath))
                        Directory.CreateDirectory(indicatorsPath);

                    string[] fileArray = Directory.GetFiles(indicatorsPath, "*.txt");

                    // Same placeholder indicator as the shared compile, so an empty user indicator
                    // folder still compiles.
                    if (fileArray == null || fileArray.Length == 0)
                    {
                        using (StreamWriter outfile = new StreamWriter(indicatorsPath + "\\DummyVBAIndicator_54321.txt"))
                        {
                            outfile.WriteLine("#Indicator");
                            outfile.WriteLine("return C");
                        }
                    }

                }   
                
                return m_IDE.Compile(nCompileType, sProject, bDebug, bStrict, bAllowPartialCompile, bForce, dKnownModified, ref sErrorLog);
            }
            catch (System.Exception e)
            {
                CFileLog.LogInfo("VBAIDEUserData.Compile", "{0} compile failed: {1}", sProject, e.ToString());
                throw;
            }
            finally
            {
                modAppUtils.UserAppPath = originalAppPath;
                m_ideLock.ExitWriteLock();
            }
        }

        public bool EmptyGlobalCode()
        {
            return false;
        }

        public void SaveVBAFunctionBool(string project, string name, string code)
        {
            if (!m_ideLock.TryEnterWriteLock(LOCK_TIMEOUT))
                throw new System.ApplicationException("SaveVBAFunctionBool: IDE lock timeout");

            try
            {
                // Script files go under Strategies\<project>\Boolean, one per name, and an
                // existing file is overwritten.
                string dirPath = m_vbaFolder + "Strategies\\" + project + "\\Boolean";

                if (!Directory.Exists(dirPath))
                {
                    Directory.CreateDirectory(dirPath);
                }

                // Open the file to write data
                System.IO.StreamWriter outfile = null;
                string strCode = null;

                outfile = new System.IO.StreamWriter(dirPath + "\\" + name + ".TXT", false);

                try
                {
                    // The code is written as a single Return expression under a #Boolean header.
                    // For code "C > O" the file reads "#Boolean", newline, "Return C > O".
                    strCode = "#Boolean\r\nReturn " + code;
                    outfile.Write(strCode);
                }
                finally
                {
                    outfile.Close();
                }
            }
            finally
            {
                m_ideLock.ExitWriteLock();
            }
        }

        public void SaveVBAFunctionFloat(string project, string name, string code)
        {
            if (!m_ideLock.TryEnterWriteLock(LOCK_TIMEOUT))
                throw new System.ApplicationException("SaveVBAFunctionFloat: IDE lock timeout");

            try
            {
                string dirPath = m_vbaFolder + "Strategies\\" + project + "\\Float";

                if (!Directory.Exists(dirPath))
                {
                    Directory.CreateDirectory(dirPath);
                }

                // Open the file to write data
                System.IO.StreamWriter outfile = null;
                string strCode = null;

                outfile = new System.IO.StreamWriter(dirPath + "\\" + name + ".TXT", false);

                try
                {
                    // Same layout as the Boolean case but with a #Float header, under the Float
                    // folder.
                    strCode = "#Float\r\nReturn " + code;
                    outfile.Write(strCode);
                }
                finally
                {
                    outfile.Close();
                }
            }
            finally
            {
                m_ideLock.ExitWriteLock();
            }
        }

        public CVBAFuncBool BindVBAFunctionBool(string name)
        {
            if (!m_ideLock.TryEnterWriteLock(LOCK_TIMEOUT))
                throw new System.ApplicationException("BindVBAFunctionBool: IDE lock timeout");

            // Binding resolves against this user's path, so the global path is swapped only while
            // the lock is held.
            string orig = modAppUtils.UserAppPath;
            modAppUtils.UserAppPath = m_userAppPath;

            try
            {
                return new CVBAFuncBool(name);
            }
            finally
            {
                modAppUtils.UserAppPath = orig;
                m_ideLock.ExitWriteLock();
            }
        }

        public CVBAFuncFloat BindVBAFunctionFloat(string name)
        {
            if (!m_ideLock.TryEnterWriteLock(LOCK_TIMEOUT))
                throw new System.ApplicationException("BindVBAFunctionFloat: IDE lock timeout");

            string orig = modAppUtils.UserAppPath;
            modAppUtils.UserAppPath = m_userAppPath;

            try
            {
                return new CVBAFuncFloat(name);
            }
            finally
            {
                modAppUtils.UserAppPath = orig;
                m_ideLock.ExitWriteLock();
            }
        }

        #region IOTVBAScriptNotify Implementation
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
