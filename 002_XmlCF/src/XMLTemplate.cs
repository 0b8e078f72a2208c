/*
 * Loads camera templates from an XML file into a dictionary keyed by a running number, and defines
 * a Camera settings object that pairs one Template with address, port and login values.
 * ReadXmlFile reads elements in document order and keeps the latest text of each known element in
 * local variables. When an element whose name contains "id_" arrives after a brand has been read,
 * it stores a Template built from those locals and clears them for the next record.
 * AsciiToUnicode2 copies a string into unmanaged memory, passes it to a native routine and reads
 * the result back.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Xml;

namespace XmlCF
{
	/// <summary>
	/// Plain holder for one template's values, with every string defaulting to empty. ReadXmlFile
	/// stores brand and model lower-cased and the URL and PTZ strings exactly as read.
	/// </summary>
	public class Template
	{
		private string _cameraBrand = "";

		private string _cameraModel = "";

		private string _imageUrl = "";

		private string _imagePreUrl = "";

		/// <summary>
		/// True when ImageUrl was taken from a mjpegurl element rather than an imageurl element.
		/// </summary>
		private bool _isMjpeg;

		private string _pUp = "";

		private string _pDown = "";

		private string _pLeft = "";

		private string _pRight = "";

		private string _pZp = "";

		private string _pZm = "";

		public string CameraBrand
		{
			get
			{
				return _cameraBrand;
			}
			set
			{
				_cameraBrand = value;
			}
		}

		public string CameraModel
		{
			get
			{
				return _cameraModel;
			}
			set
			{
				_cameraModel = value;
			}
		}

		public string ImageUrl
		{
			get
			{
				return _imageUrl;
			}
			set
			{
				_imageUrl = value;
			}
		}

		public string ImagePreUrl
		{
			get
			{
				return _imagePreUrl;
			}
			set
			{
				_imagePreUrl = value;
			}
		}

		public string pUp
		{
			get
			{
				return _pUp;
			}
			set
			{
				_pUp = value;
			}
		}

		public string pDown
		{
			get
			{
				return _pDown;
			}
			set
			{
				_pDown = value;
			}
		}

		public string pLeft
		{
			get
			{
				return _pLeft;
			}
			set
			{
				_pLeft = value;
			}
		}

		public string pRight
		{
			get
			{
				return _pRight;
			}
			set
			{
				_pRight = value;
			}
		}

		public string pZoomP
		{
			get
			{
				return _pZp;
			}
			set
			{
				_pZp = value;
			}
		}

		public string pZoomM
		{
			get
			{
				return _pZm;
			}
			set
			{
				_pZm = value;
			}
		}

		public bool isMjpeg
		{
			get
			{
				return _isMjpeg;
			}
			set
			{
				_isMjpeg = value;
			}
		}
	}

	/// <summary>
	/// Defaults are port 80, camera number 1, authentication off and a fresh empty Template.
	/// </summary>
	public class Camera
	{
		private bool _doAuth;

		private Template _cameraTemplate = new Template();

		private string _cameraIP = "";

		private int _cameraPort = 80;

		private int _cameraNumber = 1;

		private string _username = "";

		private string _password = "";

		public Template CameraTemplate
		{
			get
			{
				return _cameraTemplate;
			}
			set
			{
				_cameraTemplate = value;
			}
		}

		public string CameraIP
		{
			get
			{
				return _cameraIP;
			}
			set
			{
				_cameraIP = value;
			}
		}

		public int CameraPort
		{
			get
			{
				return _cameraPort;
			}
			set
			{
				_cameraPort = value;
			}
		}

		public int CameraNumber
		{
			get
			{
				return _cameraNumber;
			}
			set
			{
				_cameraNumber = value;
			}
		}

		public string Username
		{
			get
			{
				return _username;
			}
			set
			{
				_username = value;
			}
		}

		public string Password
		{
			get
			{
				return _password;
			}
			set
			{
				_password = value;
			}
		}

		public bool doAuth
		{
			get
			{
				return _doAuth;
			}
			set
			{
				_doAuth = value;
			}
		}
	}

	public static class XMLTemplate
	{
		/// <summary>
		/// Native routine called by AsciiToUnicode2 with an input buffer and an output buffer.
		/// AsciiToUnicode2 ignores its bool result.
		/// </summary>
		[DllImport("CommonCF.dll")]
		public static extern unsafe bool AsciiToUnicode(char* instr, char* outstr);

		public static unsafe string AsciiToUnicode2(string inputString)
		{
			// The appended NUL gives the native side a terminator to find.
			char[] chars = (inputString + '\0').ToCharArray();
			// The size is in bytes, with a floor of 1024. For "abc" that is 4 chars times 2 bytes,
			// which is 8, so 1024 is used. Both buffers get this size, so the output has to fit in
			// it.
			int bufferSize = Math.Max(1024, chars.Length * sizeof(char));
			IntPtr inputBuffer = Marshal.AllocHGlobal(bufferSize);
			IntPtr outputBuffer = Marshal.AllocHGlobal(bufferSize);
			Marshal.Copy(chars, 0, inputBuffer, chars.Length);
			AsciiToUnicode((char*)inputBuffer.ToPointer(), (char*)outputBuffer.ToPointer());
			// The string constructor copies characters up to the first NUL, so the buffers can be
			// freed right after.
			string result = new string((char*)outputBuffer.ToPointer());
			Marshal.FreeHGlobal(outputBuffer);
			Marshal.FreeHGlobal(inputBuffer);
			return result;
		}

		public static Dictionary<int, Template> ReadXmlFile(string filename)
		{
			using XmlTextReader xmlTextReader = new XmlTextReader(filename);
			// With a null resolver, external DTDs and entities referenced by the file are not
			// fetched.
			xmlTextReader.XmlResolver = null;
			Dictionary<int, Template> templates = new Dictionary<int, Template>();
			string cameraBrand = "";
			string cameraModel = "";
			string imageUrl = "";
			string imagePreUrl = "";
			bool isMjpeg = false;
			string pUp = "";
			string pDown = "";
			string pLeft = "";
			string pRight = "";
			string pZp = "";
			string pZm = "";
			bool recordComplete = false;
			// Keys begin at 1, because the counter is incremented before each Add.
			int templateNumber = 0;
			while (xmlTextReader.Read())
			{
				// Only start elements matter. ReadString then pulls their text, and names are
				// matched case-insensitively through ToLower.
				if (xmlTextReader.NodeType != XmlNodeType.Element)
				{
					continue;
				}
				if (xmlTextReader.Name.ToLower() == "camerabrand")
				{
					cameraBrand = xmlTextReader.ReadString().ToLower();
				}
				if (xmlTextReader.Name.ToLower() == "cameramodel")
				{
					cameraModel = xmlTextReader.ReadString().ToLower();
				}
				if (xmlTextReader.Name.ToLower() == "imageurl")
				{
					imageUrl = xmlTextReader.ReadString();
					// imageurl and mjpegurl share one slot, so whichever comes last in a record
					// sets both the URL and isMjpeg.
					isMjpeg = false;
				}
				if (xmlTextReader.Name.ToLower() == "preimageurl")
				{
					imagePreUrl = xmlTextReader.ReadString();
				}
				if (xmlTextReader.Name.ToLower() == "mjpegurl")
				{
					imageUrl = xmlTextReader.ReadString();
					isMjpeg = true;
				}
				if (xmlTextReader.Name.ToLower() == "ptz_up")
				{
					pUp = xmlTextReader.ReadString();
				}
				if (xmlTextReader.Name.ToLower() == "ptz_down")
				{
					pDown = xmlTextReader.ReadString();
				}
				if (xmlTextReader.Name.ToLower() == "ptz_left")
				{
					pLeft = xmlTextReader.ReadString();
				}
				if (xmlTextReader.Name.ToLower() == "ptz_right")
				{
					pRight = xmlTextReader.ReadString();
				}
				if (xmlTextReader.Name.ToLower() == "ptz_zoomin")
				{
					pZp = xmlTextReader.ReadString();
				}
				if (xmlTextReader.Name.ToLower() == "ptz_zoomout")
				{
					pZm = xmlTextReader.ReadString();
				}
				// Any element name containing "id_" closes a record, but only once a non-empty
				// brand is held. For example, camerabrand, imageurl and then id_7 give entry 1.
				if (xmlTextReader.Name.ToLower().Contains("id_") && cameraBrand != "")
				{
					recordComplete = true;
				}
				if (recordComplete)
				{
					templateNumber++;
					templates.Add(templateNumber, new Template
					{
						CameraBrand = cameraBrand,
						CameraModel = cameraModel,
						ImageUrl = imageUrl,
						ImagePreUrl = imagePreUrl,
						isMjpeg = isMjpeg,
						pUp = pUp,
						pDown = pDown,
						pLeft = pLeft,
						pRight = pRight,
						pZoomP = pZp,
						pZoomM = pZm
					});
					// isMjpeg is not cleared here. It keeps its value until the next imageurl or
					// mjpegurl element.
					cameraBrand = "";
					cameraModel = "";
					imageUrl = "";
					imagePreUrl = "";
					pUp = "";
					pDown = "";
					pLeft = "";
					pRight = "";
					pZp = "";
					pZm = "";
					recordComplete = false;
				}
			}
			xmlTextReader.Close();
			return templates;
		}
	}
}
