/*
 * Keeps a process-wide table of per-user VBA IDE objects keyed by an integer user key. Every read
 * and write of the table happens inside a lock on the dictionary itself, so threads adding,
 * removing or looking up users are serialised against each other. The IDE objects are created and
 * initialized elsewhere and only stored, found or removed here.
 */
using System;
using System.Collections.Generic;

namespace MibeVio
{
    public class VBAIDEUserDataManager
    {
        /// <summary>
        /// Create singleton instance
        /// </summary>
        public static VBAIDEUserDataManager Instance = new VBAIDEUserDataManager();

        /// <summary>
        /// Guarded by lock statements on this dictionary instance in every member below except
        /// NumLoadedDlls.
        /// </summary>
        private Dictionary<int, VBAIDEUserData> m_userData;

        private VBAIDEUserDataManager()
        {
            // Create a dictionary of user indexed IDEs with initial capacity equal to 100
            // which is an arbitrary number
            m_userData = new Dictionary<int, VBAIDEUserData>(100);
        }

        public void AddUserVBAIDE(int nKey, VBAIDEUserData userVBAIDE)
        {
            lock (m_userData)
            {
                // Dictionary.Add throws ArgumentException if the key is already present, so
                // callers add only new keys.
                m_userData.Add(nKey, userVBAIDE);
            }
        }

        public bool ContainsVBAIDE(int nKey)
        {
            lock (m_userData)
            {
                return m_userData.ContainsKey(nKey);
            }
        }

        public bool RemoveUserVBAIDE(int nKey)
        {
            lock (m_userData)
            {
                VBAIDEUserData userVBAIDE;

                // Terminate is called before removal; an absent key returns false and changes
                // nothing.
                if (m_userData.TryGetValue(nKey, out userVBAIDE))
                {
                    // Terminate (does nothing now that we don't unload dlls)
                    userVBAIDE.Terminate();

                    // Remove from dictionary
                    m_userData.Remove(nKey);
                    return true;
                }

                return false;
            }
        }
        public void RemoveUserVBAIDEsExcept(HashSet<int> keepKeys)
        {
            // Keys are collected first because removing from a dictionary while enumerating its
            // Keys throws InvalidOperationException; for example keys {1, 2, 3} kept with {2}
            // removes 1 and 3 and logs each of them.
            List<int> removeKeys = new List<int>(5);

            lock (m_userData)
            {
                foreach (int key in m_userData.Keys)
                {
                    if (!keepKeys.Contains(key))
                        removeKeys.Add(key);
                }

                // After enumeration is done - marked so we can remove here
                foreach (int key in removeKeys)
                {
                    // Remove from dictionary
                    m_userData.Remove(key);
                    PelviLix.CFileLog.LogInfo("VBAIDEUserDataManager.RemoveUserVBAIDEsExcept", "{0}: VBA compiler removed from the cache.", key);
                }
            }
        }

        public int NumUserVBAIDE
        {
            get
            {
                lock (m_userData)
                {
                    return m_userData.Count;
                }
            }
        }

        /// <summary>
        /// Read from the shared IDE outside the lock; VBAIDEManager must have been initialized
        /// first, otherwise IDE is null and this throws.
        /// </summary>
        public int NumLoadedDlls
        {
            get
            {
                return VBAIDEManager.Instance.IDE.NumCompiledDlls;
            }
        }

        public bool TryGetUserVBAIDE(int nKey, out VBAIDEUserData userVBAIDE)
        {
            lock (m_userData)
            {
                return m_userData.TryGetValue(nKey, out userVBAIDE);
            }
        }
    }
}
