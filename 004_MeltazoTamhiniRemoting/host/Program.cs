namespace Meltazo.Tamhini.Remoting.Host
{
    using System.ServiceProcess;

    /// <summary>
    /// The Windows service "PartProgramGenerationService" of the installed product: opens a <see cref="RemotingHost"/>
    /// with the endpoints of the configuration file when started and closes it when stopped. Under Mono it runs with
    /// mono-service.
    /// </summary>
    internal class Program : ServiceBase
    {
        private RemotingHost m_host;

        private static void Main()
        {
            Run(new Program { ServiceName = "PartProgramGenerationService" });
        }

        protected override void OnStart(string[] args)
        {
            m_host = new RemotingHost();
            m_host.Open();
        }

        protected override void OnStop()
        {
            m_host.Dispose();
        }
    }
}
