/*
 * Holds the byte constants for messages exchanged with the BSCR7000 over an MDP serial link: link
 * settings, the layout of a status byte, message IDs and values carried inside particular
 * messages. clsSymbolPower in GarleTix.cs connects at DefaultBaudRate and builds its activation
 * message from the port, message ID and peripheral values defined here.
 */
using System;

public class BSCR7000
{
	public const Int32 DefaultBaudRate     = 115200;
	public const Int32 VersionStringLength = 12;
	public const Int32 FileDataTransferMax = 26;
	
	public class Status
	{
		/// <summary>
		/// StateMask keeps the low two bits of a status byte, which hold one of the four State
		/// values, and FileError is the top bit. For 0x82, 0x82 &amp; 0x03 = 0x02 (Operational) and
		/// 0x82 &amp; 0x80 is nonzero.
		/// </summary>
		public const byte StateMask    = 0x03;
		public const byte Unused04     = 0x04;
		public const byte Unused08     = 0x08;
		public const byte Unused10     = 0x10;
		public const byte Unused20     = 0x20;
		public const byte Unused40     = 0x40;
		public const byte FileError    = 0x80;

		public class State
		{
			public const byte PowerOn             = 0x00;
			public const byte DisconnectDelay     = 0x01;
			public const byte Operational         = 0x02;
			public const byte ReconnectDelay      = 0x03;
		}
	}
	
	public class MDPPorts
	{
		public const byte BSCR7000   = 0x00;
	}
	
	public class MessageIDs
	{

		public class BSCR7000
		{
			/// <summary>
			/// ActivatePeripheral is the ID that clsSymbolPower puts in the first payload byte.
			/// </summary>
			public const byte NULL                = 0x00;
			public const byte VersionRequest      = 0x01;
			public const byte VersionResponse     = 0x02;
			public const byte Event               = 0x03;
			public const byte FileUploadInit      = 0x04;
			public const byte FileUploadResponse  = 0x05;
			public const byte FileDownloadRequest = 0x06;
			public const byte FileDownloadResponse= 0x07;
			public const byte FileDataTransfer    = 0x08;
			public const byte FileDataResponse    = 0x09;
			public const byte SetConfigData       = 0x0A;
			public const byte ActivatePeripheral  = 0x0B;
		}
	}

	public class MessageValues
	{
		public class BSCR7000
		{
			public class FileUploadResponse
			{
				public class Status
				{
					public const Byte OK           = 0x00;
					public const Byte Size         = 0x01;
				}
			}
			public class FileDownloadResponse
			{
				public class Status
				{
					public const Byte OK           = 0x00;
					public const Byte NoFile       = 0x01;
				}
			}
			public class FileDataResponse
			{
				public class Status
				{
					public const Byte Next         = 0x00;
					public const Byte Sequence     = 0x01;
					public const Byte ReadWrite    = 0x02;
					public const Byte Checksum     = 0x03;
				}
			}
			public class ActivatePeripheral
			{
				/// <summary>
				/// clsSymbolPower.ActivatePeripheral sends one of these as the second payload byte,
				/// and DoPowerOn passes UPEKNoCypress.
				/// </summary>
				public const Byte None         	 = 0x00;
				public const Byte UPEK           = 0x01;
				public const Byte SCR            = 0x02;
				public const Byte UPEKNoCypress  = 0x03;
				public const Byte SCRNoCypress   = 0x04;
				public const Byte BothNoCypress  = 0x05;
			}
		}
	}
}
