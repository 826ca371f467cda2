/*
 * Holds the string keys passed to the analytics monitor; run-test keys get a device prefix at
 * tracking time, while the two XM60 keys already carry theirs.
 */
namespace Jalvifen.Analytics
{
    public static class FeatureNames
    {
        public const string RunTest = "RunTest";
        public const string RunTestNumberOfTargets = "RunTest.NumberOfTargets";
        public const string RunTestComplete = "RunTest.Complete";
        public const string RunTestAbort = "RunTest.Abort";
        public const string RunTestFailed = "RunTest.TestFailed";

        public const string MonitorAmbientLight = "XM60.MonitorAmbientLight";
        public const string AmbientLightLevel = "XM60.AmbientLightLevel";
    }
}
