namespace Studio.Tools.CCT.View.Commands
{
  /// <summary>
  /// A named command that its invokers enable, show and execute.
  /// </summary>
  public interface ICommand
  {
    string Name { get; }
    bool Enabled { get; set; }
    bool Visible { get; set; }
    void Execute();
  }
}
