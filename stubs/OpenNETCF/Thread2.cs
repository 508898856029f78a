// Stand-in for OpenNETCF.Threading.Thread2 (a Compact Framework thread with Abort): a desktop Thread.
using System.Threading;

namespace OpenNETCF.Threading
{
    public class Thread2
    {
        private readonly Thread _thread;
        public Thread2(ThreadStart start) { _thread = new Thread(start) { IsBackground = true }; }
        public void Start() { _thread.Start(); }
        public bool IsAlive { get { return _thread.IsAlive; } }
        public void Abort() { _thread.Abort(); }
    }
}
