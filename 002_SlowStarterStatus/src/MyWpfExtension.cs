namespace SlowStarterStatus.My
{
	// The running application and the computer, as Visual Basic's My.Application and My.Computer give them.
	internal static class MyWpfExtension
	{
		static readonly Microsoft.VisualBasic.Devices.Computer m_Computer = new Microsoft.VisualBasic.Devices.Computer();

		internal static Application Application
		{
			get { return (Application)System.Windows.Application.Current; }
		}

		internal static Microsoft.VisualBasic.Devices.Computer Computer
		{
			get { return m_Computer; }
		}
	}
}
