namespace Meltazo.Tamhini.Remoting.Host
{
    using System;
    using System.ServiceModel.Description;
    using System.Threading;

    /// <summary>
    /// Host of the part-program generation service (the Windows service "PartProgramGenerationService"
    /// in the installed product): opens a <see cref="RemotingHost"/> with the endpoints of the
    /// configuration file and serves until Ctrl+C.
    /// </summary>
    internal static class Program
    {
        private static void Main()
        {
            using (var stopped = new ManualResetEvent(false))
            using (var host = new RemotingHost())
            {
                Console.CancelKeyPress += (sender, e) =>
                {
                    e.Cancel = true;
                    stopped.Set();
                };

                host.Open();
                foreach (ServiceEndpoint endpoint in host.Description.Endpoints)
                {
                    Console.WriteLine("PartProgramGenerationService listening on " + endpoint.Address);
                }

                stopped.WaitOne();
            }
        }
    }
}
