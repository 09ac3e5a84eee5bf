' Stand-in for the FTDI USB serial driver library (see README).
Namespace Placeholder
End Namespace
