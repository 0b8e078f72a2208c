/* Stand-in for the maker's native CommonCF.dll, which can't be had here; it exports AsciiToUnicode alone.
   Each 16-bit unit of instr carries one byte of UTF-8 text; the text is written to outstr as NUL-terminated
   UTF-16, decoded by iconv. Returns 0 on an invalid byte sequence, with what was converted up to there. */
#include <iconv.h>
#include <stdint.h>
#include <stdlib.h>

int AsciiToUnicode(const uint16_t *instr, uint16_t *outstr)
{
	size_t length = 0;
	while (instr[length] != 0)
		length++;
	char *bytes = malloc(length + 1);
	for (size_t i = 0; i < length; i++)
		bytes[i] = (char)instr[i];
	char *in = bytes, *out = (char *)outstr;
	/* outstr is as large as instr: one UTF-16 unit at most for each byte, and room for the NUL */
	size_t inLeft = length, outLeft = length * sizeof(uint16_t);
	iconv_t converter = iconv_open("UTF-16LE", "UTF-8");
	size_t converted = iconv(converter, &in, &inLeft, &out, &outLeft);
	iconv_close(converter);
	*(uint16_t *)out = 0;
	free(bytes);
	return converted != (size_t)-1;
}
