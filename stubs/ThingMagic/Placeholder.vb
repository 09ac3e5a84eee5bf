' Stand-in for the RFID reader's driver library (simulated reader, see README).
Namespace Placeholder
End Namespace
