using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;

namespace Squid.Tests
{
    // Points the MIDI device stand-in (stubs/winmm.c) at a new log file and reads back what was sent.
    public class DeviceLog
    {
        private readonly string LogPath = Path.GetTempFileName();

        public DeviceLog()
        {
            Environment.SetEnvironmentVariable("WINMM_LOG", LogPath);
        }

        // Each message as (ms since the device was opened, message in hex), once at least count
        // have come and 200 ms have passed with nothing new (10 s at the most).
        public List<(int Ms, string Msg)> Wait(int count)
        {
            string[] Lines = File.ReadAllLines(LogPath);
            for (int i = 0; i < 50; i++)
            {
                Thread.Sleep(200);
                string[] Now = File.ReadAllLines(LogPath);
                if (Now.Length >= count && Now.Length == Lines.Length)
                    break;
                Lines = Now;
            }
            return Lines.Select(Line => Line.Split(' ')).Select(Part => (int.Parse(Part[0]), Part[1])).ToList();
        }
    }
}
