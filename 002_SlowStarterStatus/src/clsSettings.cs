/*
 * Keeps the window position and launch flag in static fields shared across the program. Load must
 * run before Save, because Save writes through the registry key that Load opens.
 */
using System;
using Microsoft.Win32;

namespace SlowStarterStatus
{
	public class clsSettings
	{
		static RegistryKey m_regKey;
		public static double Top = 0d;
		public static double Left = 0d;
		public static bool StartedBySlowstarter = false;

		public static void Load()
		{
			m_regKey = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\PellaRa\SlowStarter\StatusWindow", true);
			// The -1 default applies only when the value is missing.
			Top = Convert.ToDouble(m_regKey.GetValue("Top", -1));
			Left = Convert.ToDouble(m_regKey.GetValue("Left", -1));
		}
		public static void Save()
		{
			// DWord kind stores the doubles as 32-bit integers, so fractional positions are
			// rounded on save.
			m_regKey.SetValue("Top", Top, RegistryValueKind.DWord);
			m_regKey.SetValue("Left", Left, RegistryValueKind.DWord);
		}
	}
}
