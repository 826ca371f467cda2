namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using Meltazo.Calibration.Valrevia.Model.Interface;

    /// <summary>
    /// One input of an analysis: a test document and the channel to analyse.
    /// </summary>
    public class AnalysisInput
    {
        public AnalysisInput(ITestDocument test, string channelName)
        {
            Test = test;
            ChannelName = channelName;
        }

        public ITestDocument Test { get; private set; }

        public string ChannelName { get; private set; }
    }
}
