namespace Studio.Tools.CCT.View.Commands
{
  using System;
  using System.Windows.Forms;
 
  /// <summary>
  /// Base class for all command invokers
  /// </summary>
  internal class CommandInvokerAdapter : IDisposable
  {
    /// <summary>
    /// An adapter serves one command at a time, and Bind replaces any earlier one.
    /// </summary>
    private Command mCommand;

    protected Command Command
    {
      get { return mCommand; }
    }

    /// <summary>
    /// Set this invoker to the command.
    /// </summary>
    /// <param name="command">Command</param>
    public virtual void Bind(Command command)
    {
      mCommand = command;
    }

    /// <summary>
    /// Unsubscribe this invoker from command.
    /// </summary>
    /// <param name="command">Command</param>
    public virtual void Unbind(Command command)
    {
      // The argument is not checked. Whatever command is bound is released.
      mCommand = null;
    }

    /// <summary>
    /// Dispose this invoker
    /// </summary>
    public void Dispose()
    {
      this.Dispose(true);
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Disposes this invoker object
    /// </summary>
    /// <param name="disposing">Flag indicates that Dispose() called (true), not destructor (false)</param>
    protected virtual void Dispose(bool disposing)
    {
      // This class has no finalizer, so only Dispose() reaches here, always with true, unless a
      // subclass adds one.
      if (disposing)
      {
        mCommand = null;
      }
    }
  }

  /// <summary>
  /// Adapter for Button controls
  /// </summary>
  internal class ButtonCommandInvokerAdapter : CommandInvokerAdapter
  {
    /// <summary>
    /// Add a control
    /// </summary>
    /// <param name="control">Button control</param>
    public void AddInvoker(Button control)
    {
      // Bind must run before the first click, since the handler calls Execute on the bound
      // command.
      control.Click += new EventHandler(OnControlClick);
    }

    /// <summary>
    /// Raise command event Action
    /// </summary>
    /// <param name="sender">Control</param>
    /// <param name="e">Event args</param>
    private void OnControlClick(object sender, EventArgs e)
    {
      // Passing the button as sender makes it the Invoker seen in CommandEventArgs.
      this.Command.Execute(sender, e);
    }
  }

  /// <summary>
  /// Adapter for ToolStripButton controls
  /// </summary>
  internal class ToolStripButtonCommandInvokerAdapter : CommandInvokerAdapter
  {
    /// <summary>
    /// Add a control
    /// </summary>
    /// <param name="control">Button control</param>
    public void AddInvoker(ToolStripButton control)
    {
      control.Click += new EventHandler(OnControlClick);
    }

    /// <summary>
    /// Click handler of the control
    /// </summary>
    /// <param name="sender">Control</param>
    /// <param name="e">Event args</param>
    private void OnControlClick(object sender, EventArgs e)
    {
    }
  }
}
