/*
 * Frames messages for a serial link and unframes them again. Each frame is a sync byte, a port
 * byte, a length byte, then that many data bytes. MDPSerialPort writes a message's bytes on Send.
 * Once opened, it feeds every received byte through one MDPMessageParser and raises OnMDPMessage
 * for each frame that completes. The parser keeps a partial frame between calls, so a frame split
 * across several receive events is still assembled.
 */
using System;
using System.Windows.Forms;
using System.IO.Ports;
using System.Runtime.CompilerServices;

public class MDPSerialPort
{
	public delegate void MDPMessageHandler(MDPMessage msg);
	
	protected static readonly string DefaultCOMPort = "COM1";
	protected const int DefaultBaudRate = 9600;
	
	private SerialPort port;
	private MDPSerialPort.MDPMessageHandler mdpMessageHandler;
	private MDPMessageParser parser = new MDPMessageParser();
	
	public MDPSerialPort()
	{
		port = new SerialPort(DefaultCOMPort, DefaultBaudRate);
		// Starting with an empty handler keeps the delegate non-null, so DataReceived can invoke
		// it even when nobody has subscribed.
		mdpMessageHandler = DefaultOnMDPMessage;
	}
	
	public MDPSerialPort(String portName, int baudRate)
	{
		port = new SerialPort(portName, baudRate);
		mdpMessageHandler = DefaultOnMDPMessage;
	}
	
	public event MDPMessageHandler OnMDPMessage
	{
		// Synchronized accessors lock the instance, so concurrent subscriptions can't lose a
		// delegate.
		[MethodImpl(MethodImplOptions.Synchronized)]
		add
		{
			mdpMessageHandler += value;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		remove
		{
			mdpMessageHandler -= value;
		}
	}
	
	public void Open()
	{
		port.Open();
		port.DataReceived += new SerialDataReceivedEventHandler(DataReceived);
	}
	
	public void Close()
	{
		port.DataReceived -= new SerialDataReceivedEventHandler(DataReceived);
        port.Close();		
	}
	
	public void Send(MDPMessage msg)
	{
		port.Write(msg.Message, 0, msg.MessageLength);
	}
	
	protected void DefaultOnMDPMessage(MDPMessage msg)
	{
	}
	
	/// <summary>
	/// SerialPort raises this on a worker thread, so subscribers run there rather than on the UI
	/// thread.
	/// </summary>
	private void DataReceived(object sender, SerialDataReceivedEventArgs e)
	{
		// Loops until the buffer is empty, which also drains bytes that arrive while earlier ones
		// are parsed.
		while(port.BytesToRead > 0)
		{
			byte[] Rcvdata = new byte[port.BytesToRead];
			int read = port.Read(Rcvdata, 0, Rcvdata.Length);
			
			MDPMessage msg;
			
			for(int i = 0; i < read; i++)
			{
				// Each byte advances the parser, and a non-null result means a frame just ended.
				msg = parser.Parse(Rcvdata[i]);
				
				if(msg != null)
				{
					mdpMessageHandler(msg);
				}
			}
		}
	}
}

public class MDPMessage
{
	public const byte SyncByte = 33;
	public const int IndexSyncByte = 0;
	public const int IndexPort = 1;
	public const int IndexLength = 2;
	public const int IndexData = 3;	
	
	protected byte[] m_message;
	
	public MDPMessage()
	{
		Create(0, null);
	}
	
	public MDPMessage(byte port)
	{
		Create(port, null);
	}
	
	public MDPMessage(byte port, byte[] data)
	{
		Create(port, data);
	}
	
	protected void Create(byte port, byte[] data)
	{
		// A frame is three header bytes plus data. For example, port 5 with data {10, 11} yields
		// 33, 5, 2, 10, 11.
		int len = 3;
		
		if(data != null)
		{
			len += data.Length;
		}
		
		m_message = new byte[len];
		
		m_message[IndexSyncByte] = SyncByte;
		m_message[IndexPort] = port;
		
		if(data != null)
		{
			m_message[IndexLength] = (byte)data.Length;
			
			for(int i = 0; i < data.Length; i++)
			{
				m_message[IndexData + i] = data[i];
			}
		}
		else
		{
			m_message[IndexLength] = 0;
		}
	}
	
	public byte[] Message
	{
		get
		{
			return m_message;
		}
	}
	
	public byte[] Data
	{
		get
		{
			byte[] data = null;
			
			if(m_message != null)
			{
				// Returns a copy of the bytes after the header, so changing it leaves the message
				// intact.
				data = new byte[m_message.Length - 3];
				
				for(int i = 0; i < data.Length; i++)
				{
					data[i] = m_message[IndexData + i];
				}
			}
			
			return data;
		}
	}
	
	public byte Port
	{
		get
		{
			return m_message[IndexPort];
		}
	}
	
	public int DataLength
	{
		get
		{
			return m_message.Length - 3;
		}
	}
	
	public int MessageLength
	{
		get
		{
			return m_message.Length;
		}
	}
	
	public override string ToString ()
	{
		String str = "";
		
		if(m_message != null)
		{
			int i = 0;
			
			// The loop stops before the last byte so no space trails it. For example, {33, 5, 0}
			// becomes "21 05 00".
			for(i = 0; i < m_message.Length - 1; i++)
			{
				str += m_message[i].ToString("X2") + " ";
			}
			
			str += m_message[i].ToString("X2");
		}
		
		return str;
	}
}

public class MDPMessageParser
{
	public enum ParseState : byte
	{
		WaitSync,
		WaitPort,
		WaitLength,
		WaitData,
		Complete
	}
	
	private ParseState state;
	
	private byte port;
	private byte length;
	private byte lengthRead;
	private byte[] data;

	public MDPMessageParser()
	{
	}
	
	public MDPMessage Parse(byte b)
	{
		MDPMessage msg = null;
		
		switch(state)
		{
			case ParseState.WaitSync:
			default:
				// Any unknown state restarts here, and bytes before a sync byte are dropped.
				state = ParseState.WaitSync;
			
				if(b == MDPMessage.SyncByte)
				{
					state = ParseState.WaitPort;
				}
				
				break;
				
			case ParseState.WaitPort:
				port = b;
				
				state = ParseState.WaitLength;
				
				break;
				
			case ParseState.WaitLength:
				length = b;
				
				// A zero length finishes the frame at once, with no data phase.
				if(length > 0)
				{
					data = new Byte[length];
					lengthRead = 0;
					
					state = ParseState.WaitData;
				}
				else
				{
					msg = new MDPMessage(port);
					
					state = ParseState.WaitSync;
				}
				
				break;
				
			case ParseState.WaitData:
				data[lengthRead++] = b;
				
				// A frame with length 2 completes on its second data byte, then the parser waits
				// for sync again.
				if(lengthRead == length)
				{
					msg = new MDPMessage(port, data);
					state = ParseState.WaitSync;
				}
				
				break;
		}
		
		return msg;
	}
}
