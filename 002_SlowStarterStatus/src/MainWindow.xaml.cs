/*
 * Shows progress text that a controlling program sends over cross-process messaging, and sends
 * pause, resume and abort commands back to it. On load it restores the saved position. When
 * launched with the flag it opens a listener and a broadcaster; otherwise it shows a warning and
 * arms a ten-second close. One DispatcherTimer is shared by every path that ends the window: each
 * path sets the interval and starts it, and the tick stops it and closes. Closing writes the
 * position back to settings.
 */
using XDMessaging;
using XDMessaging.Entities.Listeners;
using System;
using System.Windows;

namespace SlowStarterStatus
{
  public partial class MainWindow
	{
		XDMessagingClient m_Client;
		IXDListener _m_Listener;
		/// <summary>
		/// The setter moves the MessageReceived handler from the old listener to the new one, so
		/// replacing the listener never leaves two subscriptions.
		/// </summary>
		IXDListener m_Listener
		{
			get
			{
				return _m_Listener;
			}

			set
			{
				if (_m_Listener != null)
				{
					_m_Listener.MessageReceived -= m_Listener_MessageReceived;
				}

				_m_Listener = value;

				if (_m_Listener != null)
				{
					_m_Listener.MessageReceived += m_Listener_MessageReceived;
				}
			}
		}
		System.Windows.Threading.DispatcherTimer _m_Timer;
		/// <summary>
		/// Same pattern as the listener: the Tick handler follows whichever timer is assigned.
		/// </summary>
		System.Windows.Threading.DispatcherTimer m_Timer
		{
			get
			{
				return _m_Timer;
			}

			set
			{
				if (_m_Timer != null)
				{
					_m_Timer.Tick -= m_Timer_Tick;
				}

				_m_Timer = value;

				if (_m_Timer != null)
				{
					_m_Timer.Tick += m_Timer_Tick;
				}
			}
		}
		/// <summary>
		/// Stays null unless launched with the flag; the ?. calls in the button handlers then send
		/// nothing.
		/// </summary>
		IXDBroadcaster m_Broadcaster;

		public MainWindow()
		{
			this.Loaded += MainWindow_Loaded;
			Closing += MainWindow_Closing;

			m_Client = new XDMessagingClient();
			m_Timer = new System.Windows.Threading.DispatcherTimer();

			// This call is required by the designer.
			InitializeComponent();
			// Add any initialization after the InitializeComponent() call.
		}

		private void MainWindow_Loaded(object sender, RoutedEventArgs e)
		{
			try
			{
				clsSettings.Load();
				// Holding Shift at startup overrides the saved position with a fixed one.
				if (My.MyWpfExtension.Computer.Keyboard.ShiftKeyDown)
				{
					Top = 100.0d;
					Left = 100.0d;
				}
				else if (clsSettings.Top > -1.0d)
				{
					// Load returns -1 when nothing is stored, so a first run keeps the window's
					// default placement.
					Top = clsSettings.Top;
					Left = clsSettings.Left;
				}

				if (clsSettings.StartedBySlowstarter)
				{
					m_Listener = m_Client.Listeners.GetListenerForMode(XDTransportMode.HighPerformanceUI);
					m_Listener.RegisterChannel("SolmezaSlowStarter");
					m_Broadcaster = m_Client.Broadcasters.GetBroadcasterForMode(XDTransportMode.Compatibility);
				}
				else
				{
					txtStatus.Text = "This program should only be\r\nstarted from SlowStarter itself!\r\nIt will close in 10 seconds.";
					m_Timer.Interval = new TimeSpan(0, 0, 10);
					m_Timer.Start();
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}


		private void m_Listener_MessageReceived(object sender, XDMessageEventArgs e)
		{
			try
			{
				if (e.DataGram.Channel == "SolmezaSlowStarter")
				{
					// Every message on this channel replaces the status text; "Done" also
					// schedules a close two seconds later.
					txtStatus.Text = e.DataGram.Message;
					if (e.DataGram.Message == "Done")
					{
						m_Timer.Interval = new TimeSpan(0, 0, 2);
						m_Timer.Start();
					}
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}

		}

		private void m_Timer_Tick(object sender, EventArgs e)
		{
			// Stopping first makes the timer fire only once per Start.
			m_Timer.Stop();
			Close();
		}

		private void btnPause_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				btnPause.Visibility = Visibility.Collapsed;
				btnPlay.Visibility = Visibility.Visible;
				m_Broadcaster?.SendToChannel("SolmezaSlowStarterControl", "Pause");
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}

		}

		private void btnPlay_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				btnPlay.Visibility = Visibility.Collapsed;
				btnPause.Visibility = Visibility.Visible;
				m_Broadcaster?.SendToChannel("SolmezaSlowStarterControl", "Resume");
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}

		}

		private void btnStop_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				// The window does not wait for a reply to the abort; it closes two seconds later
				// either way.
				txtStatus.Text = "Aborting!";
				m_Broadcaster?.SendToChannel("SolmezaSlowStarterControl", "Abort");
				m_Timer.Interval = new TimeSpan(0, 0, 2);
				m_Timer.Start();
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		private void MainWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				clsSettings.Top = Top;
				clsSettings.Left = Left;
				clsSettings.Save();
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}
	}
}
