using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using SlowStarterStatus.My;

namespace SlowStarterStatus
{
	public partial class winError : Window
	{
		Exception m_Ex;
		
		public winError(Exception ex) : base()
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
			ai = null;
			txtTime.Text = DateAndTime.Now.ToShortDateString() + " " + DateAndTime.Now.ToLongTimeString();
			txtOS.Text = My.MyWpfExtension.Computer.Info.OSFullName;
			txtError.Text = FilterErrorText(m_Ex.ToString());
		}
		string FilterErrorText(string ErrorText)
		{
			string[] generatedText = ErrorText.Split(Conversions.ToCharArrayRankOne("\r"));
			var oesb = new System.Text.StringBuilder();
			oesb.Append(generatedText[0]);
			foreach (var s in generatedText)
			{
				if (s.Contains(".cs:"))
				{
					oesb.Append(s);
				}
			}
			return oesb.ToString();
		}

		private void btnEmail_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				string email = "support@slowstarter.example";
				string subject = $"Error in {txtProgram.Text}";
				string body = $"{txtProgram.Text} ver. {txtVersion.Text}%0D%0ATime: {txtTime.Text}%0D%0AOS: {txtOS.Text}%0D%0A%0D%0A{Uri.EscapeDataString(txtError.Text.Replace("\n", "\r\n"))}";

				// This just opens default email program on client
				System.Diagnostics.Process.Start($"mailto:{email}?subject={subject}&body={body}");
			}
			catch (Exception ex)
			{
				MessageBox.Show("Unable to create email");
			}
			finally
			{
				Close();
			}
		}
	}
}
