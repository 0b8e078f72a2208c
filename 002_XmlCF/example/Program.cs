/*
 * Lists the templates read from the XML file in args[0], then decodes each later argument.
 */
using System;
using XmlCF;

foreach (var (number, template) in XMLTemplate.ReadXmlFile(args[0]))
{
	Console.WriteLine($"{number}: {template.CameraBrand} {template.CameraModel} {template.ImageUrl} mjpeg={template.isMjpeg} pre={template.ImagePreUrl} ptz={template.pUp},{template.pDown},{template.pLeft},{template.pRight},{template.pZoomP},{template.pZoomM}");
}
// Starts at 1 to skip the file name.
for (int i = 1; i < args.Length; i++)
{
	Console.WriteLine(XMLTemplate.AsciiToUnicode2(args[i]));
}
