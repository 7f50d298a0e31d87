// Stands in for the XDMessaging package, which no registry serves. Messages pass between processes
// of the same user through one append-only file a channel in the temp folder, one line a message;
// a listener reads what was added to its channels' files since it registered them.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading;
using XDMessaging.Entities.Listeners;

namespace XDMessaging
{
	public enum XDTransportMode { HighPerformanceUI, Compatibility }

	public class XDMessagingClient
	{
		public readonly ListenerFactory Listeners = new ListenerFactory();
		public readonly BroadcasterFactory Broadcasters = new BroadcasterFactory();

		static readonly string m_Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "XDMessaging")).FullName;

		internal static string ChannelFile(string channel)
		{
			return Path.Combine(m_Folder, channel + ".txt");
		}
	}

	public class ListenerFactory
	{
		// HighPerformanceUI raises MessageReceived on the creating thread, Compatibility on a background thread.
		public IXDListener GetListenerForMode(XDTransportMode mode)
		{
			return new XDListener(mode == XDTransportMode.HighPerformanceUI ? SynchronizationContext.Current : null);
		}
	}

	public class BroadcasterFactory
	{
		public IXDBroadcaster GetBroadcasterForMode(XDTransportMode mode)
		{
			return new XDBroadcaster();
		}
	}

	public interface IXDBroadcaster
	{
		void SendToChannel(string channel, string message);
	}

	public class DataGram
	{
		public string Channel { get; internal set; }
		public string Message { get; internal set; }
	}

	public class XDMessageEventArgs : EventArgs
	{
		public DataGram DataGram { get; internal set; }
	}

	class XDBroadcaster : IXDBroadcaster
	{
		public void SendToChannel(string channel, string message)
		{
			byte[] line = Encoding.UTF8.GetBytes(message + "\n");
			using (var stream = new FileStream(XDMessagingClient.ChannelFile(channel), FileMode.Append, FileAccess.Write, FileShare.ReadWrite))
			{
				stream.Write(line, 0, line.Length);
			}
		}
	}

	class XDListener : IXDListener
	{
		readonly SynchronizationContext m_Context;
		readonly Dictionary<string, long> m_Read = new Dictionary<string, long>();

		public event EventHandler<XDMessageEventArgs> MessageReceived;

		public XDListener(SynchronizationContext context)
		{
			m_Context = context;
			new Thread(Poll) { IsBackground = true }.Start();
		}

		public void RegisterChannel(string channel)
		{
			var file = new FileInfo(XDMessagingClient.ChannelFile(channel));
			lock (m_Read) m_Read[channel] = file.Exists ? file.Length : 0;
		}

		void Poll()
		{
			while (true)
			{
				Thread.Sleep(100);
				lock (m_Read)
				{
					foreach (var channel in new List<string>(m_Read.Keys))
					{
						try
						{
							ReadChannel(channel);
						}
						catch (IOException)
						{
							// Read again at the next poll.
						}
					}
				}
			}
		}

		void ReadChannel(string channel)
		{
			string path = XDMessagingClient.ChannelFile(channel);
			if (!File.Exists(path)) return;
			using (var stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
			{
				long start = m_Read[channel];
				var bytes = new byte[stream.Length - start];
				stream.Position = start;
				for (int count = 0, read = 1; count < bytes.Length && read > 0; count += read)
				{
					read = stream.Read(bytes, count, bytes.Length - count);
				}
				// Only whole lines are read; a line still being written waits for the next poll.
				int end = Array.LastIndexOf(bytes, (byte)'\n') + 1;
				m_Read[channel] = start + end;
				string[] messages = Encoding.UTF8.GetString(bytes, 0, end).Split('\n');
				for (int i = 0; i < messages.Length - 1; i++)
				{
					Raise(new XDMessageEventArgs { DataGram = new DataGram { Channel = channel, Message = messages[i] } });
				}
			}
		}

		void Raise(XDMessageEventArgs args)
		{
			if (m_Context == null) MessageReceived?.Invoke(this, args);
			else m_Context.Post(state => MessageReceived?.Invoke(this, args), null);
		}
	}
}

namespace XDMessaging.Entities.Listeners
{
	public interface IXDListener
	{
		void RegisterChannel(string channel);
		event EventHandler<XDMessageEventArgs> MessageReceived;
	}
}
