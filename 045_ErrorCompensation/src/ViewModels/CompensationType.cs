/*
 * Names the two compensation kinds: incremental and absolute.
 */
namespace ErrorCompensation.Compensation
{
  public enum CompensationType
  {
    Incremental,
    Absolute
  }
}
