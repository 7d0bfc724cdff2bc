/* Stand-in for the Windows CE system library coredll.dll: only SipShowIM, which on the device
   shows (1) or hides (0) the system input panel. Here it tells on stderr what it was asked. */
#include <stdio.h>

void SipShowIM(int flag)
{
    fprintf(stderr, "coredll: SipShowIM(%d)\n", flag);
}
