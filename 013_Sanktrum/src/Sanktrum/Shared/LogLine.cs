/*
 * Plain data holder: three strings, two 16-bit coordinates and a 32-bit id.
 */
using System;

namespace Sanktrum.Shared
{
    public class LogLine
    {
        public string mt;
        public string msg;
        public string dt;
        
        public UInt16 x;
        public UInt16 y;        
        public UInt32 id;
    }
}
