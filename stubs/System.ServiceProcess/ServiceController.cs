// Stand-in for the Windows service control manager's client (System.ServiceProcess.ServiceController): the members the
// part-program client (028) calls. A service program runs here under mono-service, which, while the service runs,
// holds a lock on its default lock file /tmp/<program file>.lock; the service's program is named after the service.
using System.Runtime.InteropServices;

namespace System.ServiceProcess
{
    public enum ServiceControllerStatus
    {
        Stopped = 1,
        Running = 4
    }

    public class ServiceController
    {
        private const int ReadOnly = 0;
        private const int TestLock = 3;
        private readonly string m_name;

        public ServiceController(string name)
        {
            m_name = name;
        }

        /// <summary>
        /// Running while a live process holds the lock on the service's lock file, else Stopped (no file, or a file
        /// left by a process that has ended).
        /// </summary>
        public ServiceControllerStatus Status
        {
            get
            {
                int fd = open("/tmp/" + m_name + ".exe.lock", ReadOnly);
                if (fd < 0)
                {
                    return ServiceControllerStatus.Stopped;
                }

                try
                {
                    // lockf's test fails only while another process holds a lock on the file.
                    return lockf(fd, TestLock, 0) == 0 ? ServiceControllerStatus.Stopped : ServiceControllerStatus.Running;
                }
                finally
                {
                    close(fd);
                }
            }
        }

        [DllImport("libc")]
        private static extern int open(string path, int flags);

        [DllImport("libc")]
        private static extern int lockf(int fd, int cmd, long len);

        [DllImport("libc")]
        private static extern int close(int fd);
    }
}
