/*
 * Exception raised for MML syntax errors and MIDI device failures, carrying a message.
 */
using System;

namespace Squid
{
    public class MML_Exception : Exception
    {
        public MML_Exception() { }

        public MML_Exception(string Message) : base(Message) { }
    }
}
