using Meltazo.Calibration.Jalvifen.Services;
using Xunit;

namespace Capture.Tests
{
    // Job 5: the user registration file is written and read back (the activation it then drives needs
    // the program's entry assembly and is tested in CaptureParts.Tests against the refusing licence server).
    public class RegistrationTests
    {
        [Fact]
        public void RegistrationFileRoundTrips()
        {
            var text = UserRegistration.SerializeObject(new UserRegistration { Name = " Ann ", Company = "Works", Country = "UK", MarketingAccepted = true });
            var read = UserRegistration.DeserializeObject(text);
            Assert.Equal(" Ann ", read.Name);
            Assert.Equal("Works", read.Company);
            Assert.True(read.MarketingAccepted);
            Assert.False(read.MeltazoImprovementProgrammeOptIn);
        }
    }
}
