/*
 * Tests that the status window's saved position survives a save and reload, after its registry key
 * is deleted so that Load first gives -1 for both.
 */
using Microsoft.Win32;
using Xunit;

namespace SlowStarterStatus.Tests
{
	public class SettingsTests
	{
		[Fact]
		public void WindowPlaceOutlivesARestart()
		{
			Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\PellaRa\SlowStarter\StatusWindow", false);
			clsSettings.Load();
			Assert.Equal(-1d, clsSettings.Top);
			Assert.Equal(-1d, clsSettings.Left);

			clsSettings.Top = 240d;
			clsSettings.Left = 360d;
			clsSettings.Save();
			// Zeroing both values first proves that Load brings 240 and 360 back from the
			// registry.
			clsSettings.Top = clsSettings.Left = 0d;
			clsSettings.Load();
			Assert.Equal(240d, clsSettings.Top);
			Assert.Equal(360d, clsSettings.Left);
		}
	}
}
