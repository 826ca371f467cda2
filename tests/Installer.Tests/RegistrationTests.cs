using CustomMBA.Model;
using Xunit;

// 020's registration page (RegistrationVM) uses WPF collection views and does not load under
// Mono; what it saves for the next install does.
public class RegistrationTests
{
    [Fact]
    public void SavedRegistrationDetailsComeBackForTheNextInstall()
    {
        var details = new UserRegistration { Name = "A. User", Company = "Lab", EmailAddress = "a@lab.example", Country = "France", MarketingAccepted = true };
        UserRegistration read = UserRegistration.DeserializeObject(UserRegistration.SerializeObject(details));
        Assert.Equal(new[] { "A. User", "Lab", "a@lab.example", "France" }, new[] { read.Name, read.Company, read.EmailAddress, read.Country });
        Assert.True(read.MarketingAccepted);
        Assert.Null(read.MeltazoImprovementProgrammeOptIn);

        details.MeltazoImprovementProgrammeOptIn = false;
        Assert.False(UserRegistration.DeserializeObject(UserRegistration.SerializeObject(details)).MeltazoImprovementProgrammeOptIn);
        Assert.Equal("", UserRegistration.SerializeObject(null));
    }
}
