/*
 * Names a direction choice: forward, reverse, or both.
 */
namespace ErrorCompensation.ViewModels
{
  public enum Direction
  {
    Forward,
    Reverse,
    Both
  }
}
