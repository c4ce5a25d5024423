namespace Studio.Tools.CCT.View.Commands
{
  using System;

  /// <summary>
  /// Custom attribute for command manager.
  /// Allows to define a method as a command handler.
  /// You can specify a number of attributes for one command handler
  /// </summary>
  [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
  public sealed class CommandHandlerAttribute : Attribute
  {
    /// <summary>
    /// AllowMultiple lets one method handle several commands. Each attribute becomes a separate
    /// handler entry.
    /// </summary>
    private string mCommandName;

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="commandName">Command name</param>
    public CommandHandlerAttribute(string commandName)
    {
      // The name must already be registered in CommandManager when RegisterHandlers runs, or the
      // lookup throws KeyNotFoundException.
      mCommandName = commandName;
    }

    /// <summary>
    /// Command name
    /// </summary>
    public string CommandName
    {
      get
      {
        return mCommandName;
      }
    }
  }
}
