/*
 * Exercises XMLTemplate on small temporary files: only branded records are numbered, from 1; a
 * malformed file raises XmlException and is released; AsciiToUnicode2 decodes UTF-8 bytes held as
 * characters.
 */
using System.IO;
using Xunit;

namespace XmlCF.Tests
{
	public class XMLTemplateTests
	{
		[Fact]
		public void ReadXmlFileNumbersBrandedRecordsFromOne()
		{
			string filename = Path.GetTempFileName();
			File.WriteAllText(filename, @"<cameras>
<camera><CameraBrand>AXIS</CameraBrand><CameraModel>M1011</CameraModel><ImageUrl>/jpg/image.jpg</ImageUrl><PreImageUrl>/pre.cgi</PreImageUrl>
<ptz_up>up</ptz_up><ptz_down>down</ptz_down><ptz_left>left</ptz_left><ptz_right>right</ptz_right><ptz_zoomin>in</ptz_zoomin><ptz_zoomout>out</ptz_zoomout><id_1/></camera>
<camera><CameraModel>Nameless</CameraModel><id_2/></camera>
<camera><CameraBrand>Panasonic</CameraBrand><CameraModel>BL-C1</CameraModel><MjpegUrl>/nphMotionJpeg</MjpegUrl><id_3/></camera>
</cameras>");
			var templates = XMLTemplate.ReadXmlFile(filename);
			File.Delete(filename);

			// The brandless record is skipped, so Panasonic is 2 despite its id_3 tag.
			Assert.Equal(new[] { 1, 2 }, templates.Keys);
			Template axis = templates[1], panasonic = templates[2];
			// Brand and model are lower-cased; URLs keep their case.
			Assert.Equal(("axis", "m1011", "/jpg/image.jpg", "/pre.cgi", false), (axis.CameraBrand, axis.CameraModel, axis.ImageUrl, axis.ImagePreUrl, axis.isMjpeg));
			Assert.Equal(new[] { "up", "down", "left", "right", "in", "out" }, new[] { axis.pUp, axis.pDown, axis.pLeft, axis.pRight, axis.pZoomP, axis.pZoomM });
			// MjpegUrl fills ImageUrl and sets isMjpeg; absent fields read as empty strings.
			Assert.Equal(("panasonic", "bl-c1", "/nphMotionJpeg", "", true), (panasonic.CameraBrand, panasonic.CameraModel, panasonic.ImageUrl, panasonic.ImagePreUrl, panasonic.isMjpeg));
			Assert.Equal("", panasonic.pUp);
		}

		[Fact]
		public void ReadXmlFileReleasesAMalformedFile()
		{
			string filename = Path.GetTempFileName();
			File.WriteAllText(filename, "<cameras><camera><CameraBrand>AXIS</CameraBrand>");
			Assert.Throws<System.Xml.XmlException>(() => XMLTemplate.ReadXmlFile(filename));
			// FileShare.None would fail here if the reader still held the file.
			File.Open(filename, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose();
			File.Delete(filename);
		}

		[Fact]
		public void AsciiToUnicode2DecodesUtf8Bytes()
		{
			Assert.Equal("plain text", XMLTemplate.AsciiToUnicode2("plain text"));
			// C3 A9 is é in UTF-8, so two characters decode to one.
			Assert.Equal("caf\u00E9", XMLTemplate.AsciiToUnicode2("caf\u00C3\u00A9"));
		}
	}
}
