/* Stand-in for emarcstring.dll, a native Windows library that is not to be had here: FindStr, the
   search that NegEx.FindString uses when punctuation is ignored. Built with gcc into
   libemarcstring.so, which Mono loads for the program's Declare ... Lib "emarcstring.dll". */
#include <ctype.h>
#include <string.h>

/* Punctuation and spaces are masked: only letters and digits take part in a match. */
static int masked(unsigned char c) { return !isalnum(c); }

/* Finds Search in Text, from the 1-based StartIndex on (0 counts as 1), comparing letters and
   digits only, without regard to case; punctuation and spaces on either side are passed over.
   Returns the 0-based index in Text where the match begins, or -1, and writes the matched
   original text into MatchedString (within its length). */
int FindStr(int StartIndex, const char *Text, const char *Search, char *MatchedString, int IgnorePunctuation)
{
    size_t n = strlen(Text), start = StartIndex > 1 ? (size_t)StartIndex - 1 : 0, room = strlen(MatchedString);
    for (size_t i = start; i < n; i++) {
        if (masked((unsigned char)Text[i])) continue;
        size_t t = i, s = 0, end = i;
        int matched = 0;
        while (1) {
            while (Search[s] && masked((unsigned char)Search[s])) s++;
            if (!Search[s]) { matched = end > i; break; }
            while (t < n && masked((unsigned char)Text[t])) t++;
            if (t >= n || toupper((unsigned char)Text[t]) != toupper((unsigned char)Search[s])) break;
            end = ++t;
            s++;
        }
        if (matched) {
            size_t len = end - i < room ? end - i : room;
            memcpy(MatchedString, Text + i, len);
            memset(MatchedString + len, 0, room - len);
            return (int)i;
        }
    }
    return -1;
}
