/*
 * Names the two sign conventions for output values: errors or compensations.
 */
namespace ErrorCompensation.ViewModels
{
  public enum CompensationSignConvention
  {
    AsErrors,
    AsCompensations
  }
}
