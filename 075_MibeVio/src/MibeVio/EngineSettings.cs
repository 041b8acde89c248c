/*
 * Reads and writes application settings in the INI file named by SettingsFileName, which must be
 * set before Load or any other member is used. Load fills the flags and CurrentProfiles, which
 * maps a base name from GetBaseProfileName to the full profile name in use. The profile lookups
 * and AddCurrentProfile work on that map, and AddCurrentProfile rewrites the UsedProfiles section
 * to match it. Training periodicity, compression and the GA iteration limit are read from or
 * written to the file on every call and are not kept in memory.
 */
using System;
using System.Collections.Generic;
using CallaRo;
using PelviLix;
using System.Text.RegularExpressions;


namespace MibeVio
{
	static class EngineSettings
	{
		public static string SettingsFileName;
		public static int SignalsAccuracyObsolete;
		/// <summary>
		/// Keys compare ordinally, ignoring case. The map stays null until Load runs.
		/// </summary>
		public static Dictionary<string, string> CurrentProfiles; // baseProfile - realProfile
		public static bool UseOmniData;
		public static bool EnableTrainig;
		public static bool EnableEditing;
		public static bool LogBadInputs;
		public static bool Debug;
		public static bool TraceVerbose;
		public static bool DumpTrades;

		/// <summary>
		/// Changed only through SetContinuousTraining, which saves the value to the file first.
		/// </summary>
		static bool m_continuousTraining;

		public static void Load()
		{
			SignalsAccuracyObsolete = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "Signals", "Accuracy", "0"));
			//
			CurrentProfiles = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			System.Collections.SortedList lstUsedProfiles = CIni.LoadSectionFromIni(SettingsFileName, "UsedProfiles", string.Empty);
			// With no UsedProfiles entries, the single Profiles/Current value is used instead. An
			// empty value adds nothing.
			if (lstUsedProfiles.Count == 0)
			{
				string usedProfile = CIni.LoadStringFromIni(SettingsFileName, "Profiles", "Current", string.Empty);
				if (usedProfile != string.Empty)
				{
					string baseProfileName = GetBaseProfileName(usedProfile, true);
					CurrentProfiles.Add(baseProfileName, usedProfile);
				}
			}
			else
			{
				foreach (string usedProfile in lstUsedProfiles.Keys)
				{
					string baseProfileName = GetBaseProfileName(usedProfile, true);
					// Each base name keeps the first profile found in the SortedList's key order.
					// Later names with the same base are skipped, so Add never meets a duplicate
					// key.
					if (CurrentProfiles.ContainsKey(baseProfileName)) continue;
					//
					CurrentProfiles.Add(baseProfileName, usedProfile);
				}
			}
			//
			string iniVal;
			int intVal;
			iniVal = CIni.LoadStringFromIni(SettingsFileName, "General", "LogBadInputs", "0");
			// LogBadInputs accepts either a number, where nonzero means true, or the word True in
			// any case.
			if(int.TryParse(iniVal, out intVal))
				LogBadInputs = intVal != 0;
			else
				LogBadInputs = string.Compare(iniVal, "True", true) == 0;
			Debug = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "General", "Debug", "0")) != 0;
			TraceVerbose = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "General", "TraceVerbose", "0")) != 0;
			DumpTrades = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "General", "DumpTrades", "0")) != 0;
			// The setting is inverted, and DisableOmniData defaults to "1". With no entry
			// UseOmniData is false; it is true only when the file holds 0.
			UseOmniData = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "General", "DisableOmniData", "1")) == 0;
			EnableTrainig = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "General", "EnableTraining", "0")) != 0;
			EnableEditing = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "General", "EnableEditing", "0")) != 0;
			//
			m_continuousTraining = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "Training", "Continuous", "0")) != 0;
		}
		
		public static bool ContinuousTraining { get { return m_continuousTraining; } }
		public static void SetContinuousTraining(bool value)
		{
			CIni.SaveStringToIni(SettingsFileName, "Training", "Continuous", value ? "1" : "0");
			m_continuousTraining = value;
		}

		public static enuPeriodicity GetLastTrainingPeriodicity(string profile)
		{
			// Defaults to Daily when the profile's section has no entry. The value is stored as
			// the enum's integer.
			return (enuPeriodicity)modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "Training_" + profile, "LastPeriodicity", modDBUtils.NumericToUS((int)enuPeriodicity.Daily)));
		}
		public static void SetLastTrainingPeriodicity(string profile, enuPeriodicity value)
		{
			CIni.SaveStringToIni(SettingsFileName, "Training_" + profile, "LastPeriodicity", modDBUtils.NumericToUS((int)value));
		}

		public static short GetLastTrainingCompression(string profile)
		{
			// Defaults to a compression of 1.
			return (short)modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "Training_" + profile, "LastCompression", "1"));
		}
		public static void SetLastTrainingCompression(string profile, short value)
		{
			CIni.SaveStringToIni(SettingsFileName, "Training_" + profile, "LastCompression", modDBUtils.NumericToUS(value));
		}

		public static int GAMaxIterationsPerSession
		{
			get
			{
				// Read from the file on every access. Defaults to 5000.
				return modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(SettingsFileName, "GASettings", "MaxIterationsPerSession", "5000"));
			}
		}

		public static bool IsCurrentProfile(string profile)
		{
			string currentProfile;
			string baseProfile = GetBaseProfileName(profile, true);
			//
			if (!CurrentProfiles.TryGetValue(baseProfile, out currentProfile))
			{
				return false;
			}
			//
			return string.Compare(currentProfile, profile, true) == 0;
		}
		public static string GetCurrentProfile(string profile)
		{
			string currentProfile;
			string baseProfile = GetBaseProfileName(profile, true);
			//
			if (!CurrentProfiles.TryGetValue(baseProfile, out currentProfile))
			{
				return string.Empty;
			}
			//
			return currentProfile;
		}
		public static string GetProfileForScript(string scriptProfile)
		{
			// Returns the first value in the map's enumeration order that starts with
			// scriptProfile after both are upper-cased. Returns an empty string when nothing
			// matches.
			foreach (string currentProfile in CurrentProfiles.Values)
			{
				if (currentProfile.ToUpper().StartsWith(scriptProfile.ToUpper()))
				{
					return currentProfile;
				}
			}
			return string.Empty;
		}

		public static void AddCurrentProfile(string profile)
		{
			string baseProfile = GetBaseProfileName(profile, true);
			//
			if (CurrentProfiles.ContainsKey(baseProfile)) CurrentProfiles.Remove(baseProfile);
			CurrentProfiles.Add(baseProfile, profile);
			//
			CIni.SaveStringToIni(SettingsFileName, "UsedProfiles", (string)null, string.Empty);	// delete section
			// After the section is cleared, one entry per map value is written back, so names that
			// were replaced drop out of the file.
			foreach (string usedProfile in CurrentProfiles.Values)
			{
				CIni.SaveStringToIni(SettingsFileName, "UsedProfiles", usedProfile, "1");
			}
		}

		/// <summary>
		/// Traced example: "Trend V3 (Re-trained)" is cut at " (Re-trained)" to give "Trend V3",
		/// and no " (" remains. With uniqueForScript set, the trailing V plus digits matches, the
		/// last " V" is at index 5, and the result is "Trend". A " (" at index 0 is not cut,
		/// because pos must be above 0.
		/// </summary>
		public static string GetBaseProfileName(string profile, bool uniqueForScript)
		{
			string result = profile;
			//
			int pos = profile.IndexOf(" (Re-trained)", StringComparison.OrdinalIgnoreCase);
			if (pos >= 0)
			{
				result = profile.Substring(0, pos);
			}
			pos = result.IndexOf(" (", StringComparison.OrdinalIgnoreCase);
			if (pos > 0)
			{
				result = result.Substring(0, pos);
			}
			if (uniqueForScript)
			{
				if (Regex.IsMatch(result, @"V\d+$", RegexOptions.IgnoreCase))
				{
					int slashIndex = result.LastIndexOf(" V", result.Length - 1, StringComparison.CurrentCultureIgnoreCase);
					if (slashIndex > 0)
					{
						result = result.Substring(0, slashIndex);
					}
				}
			}
			return result;
		}

		public static string RemoveSuffix(string name)
		{
			string dp_name = name;
			while (true)
			{
				// Each pass cuts at the last "(" and trims trailing spaces, until no "(" remains
				// past index 0. For example, "Name (a) (b)" becomes "Name (a)" and then "Name".
				int paren_start_pos = dp_name.LastIndexOf("(", StringComparison.OrdinalIgnoreCase);
				if (paren_start_pos <= 0) break;
				dp_name = dp_name.Substring(0, paren_start_pos).TrimEnd(" ".ToCharArray());
			}
			return dp_name;
		}

		public static string GetProfileNameNoTraining(string profile)
		{
			// Drops only " (Re-trained)" and whatever follows it. Other suffixes are kept.
			int pos = profile.IndexOf(" (Re-trained)", StringComparison.OrdinalIgnoreCase);
			if (pos >= 0)
			{
				return profile.Substring(0, pos);
			}
			return profile;
		}

	}
}
