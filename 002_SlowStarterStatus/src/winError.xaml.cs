/*
 * Dialog that describes an exception with program name, version, local time and OS, and can open a
 * prefilled email in the default mail handler. Before display, the exception text keeps its first
 * line plus only the stack lines that point into .cs files.
 */
using System;
using System.Windows;

namespace SlowStarterStatus
{
	public partial class winError : Window
	{
		Exception m_Ex;
		
		public winError(Exception ex)
		{
			this.Loaded += winError_Loaded;

			// This call is required by the designer.
			InitializeComponent();
			// Add any initialization after the InitializeComponent() call.

			m_Ex = ex;
		}

		private void btnOK_Click(object sender, RoutedEventArgs e)
		{
			Close();
		}

		private void winError_Loaded(object sender, RoutedEventArgs e)
		{
			var ai = My.MyWpfExtension.Application.Info;
			txtProgram.Text = ai.ProductName;
			txtVersion.Text = $"{ai.Version.Major}.{ai.Version.Minor}.{ai.Version.Build}" ;
			txtTime.Text = DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString();
			txtOS.Text = My.MyWpfExtension.Computer.Info.OSFullName;
			txtError.Text = FilterErrorText(m_Ex.ToString());
		}
		string FilterErrorText(string ErrorText)
		{
			string[] records = ErrorText.Split('\r');
			var sb = new System.Text.StringBuilder();
			sb.Append(records[0]);
			foreach (var record in records)
			{
				if (record.Contains(".cs:"))
				{
					sb.Append(record);
				}
			}
			return sb.ToString();
		}

		private void btnEmail_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				string email = "support@slowstarter.example";
				string subject = $"Error in {txtProgram.Text}";
				// Each '\n' is turned back into CRLF before escaping, so the error lines break
				// like the %0D%0A separators.
				string body = $"{txtProgram.Text} ver. {txtVersion.Text}%0D%0ATime: {txtTime.Text}%0D%0AOS: {txtOS.Text}%0D%0A%0D%0A{Uri.EscapeDataString(txtError.Text.Replace("\n", "\r\n"))}";

				// This just opens default email program on client
				System.Diagnostics.Process.Start($"mailto:{email}?subject={subject}&body={body}");
			}
			catch (Exception)
			{
				MessageBox.Show("Unable to create email");
			}
			finally
			{
				// The dialog closes whether or not the mail handler opened.
				Close();
			}
		}
	}
}
