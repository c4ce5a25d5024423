namespace Studio.Tools.CCT.View.Commands
{
  using System;
  using System.Collections.Generic;
  using System.Collections.ObjectModel;
  using System.ComponentModel;
  using System.Windows.Forms;

  /// <summary>
  /// Collection of invokers
  /// </summary>
  internal class InvokersSet : KeyedCollection<object, Component>
  {
    /// <summary>
    /// Each component is its own key, so an invoker can appear at most once. Adding it again throws
    /// ArgumentException.
    /// </summary>
    protected override object GetKeyForItem(Component item)
    {
      return item;
    }
  }

  /// <summary>
  /// Command daemon.
  /// Commands have unique names - "Save", "Open", "Exit".
  /// </summary>
  public class Command : IDisposable, ICommand
  {
    private string mName;
    private bool mEnabled;
    private bool mVisibled;
    private InvokersSet mInvokers;

    /// <summary>
    /// Command had been invoked.
    /// Every invoker usually subscribes hanlder to this event.
    /// To raising this event you need to call  Execute() method
    /// </summary>
    public event EventHandler<CommandEventArgs> Action;

    /// <summary>
    /// Command name
    /// </summary>
    public string Name
    {
      get { return mName; }
    }

    /// <summary>
    /// If command is enabled then all its involers are enabled.
    /// If command is disabled then all its involers are disabled.
    /// </summary>
    public bool Enabled
    {
      get { return mEnabled; }
      set
      {
        // The value is stored and pushed to the invokers present now. Invokers added later keep
        // their own state until Enabled is set again.
        InvokersEnabled(value);
      }
    }

    /// <summary>
    /// If command is visible then all its involers are visible.
    /// If command is invisible then all its involers are invisibles.
    /// </summary>
    public bool Visible
    {
      get { return mVisibled; }
      set
      {
        InvokersVisible(value);
      }
    }

    public Command(string name)
    {
      mInvokers = new InvokersSet();
      mName = name;
    }

    /// <summary>
    /// Change a group of all command involers visible state
    /// </summary>
    /// <param name="value"></param>
    private void InvokersVisible(bool value)
    {
      mVisibled = value;

      // The wrapper is a view over mInvokers, not a copy, so invokers must not be added or removed
      // from inside this loop.
      ReadOnlyCollection<Component> invokersCopy
        = new ReadOnlyCollection<Component>(mInvokers);

      // Tool strip items are components, not controls, so each kind is set on its own.
      foreach (Component invoker in invokersCopy)
      {
        if (invoker is Control)
        {
          ((Control)invoker).Visible = value;
        }
        else
        {
          ((ToolStripItem)invoker).Visible = value;
        }
      }
    }

    /// <summary>
    /// Enable or disable everyone
    /// </summary>
    /// <param name="value"></param>
    private void InvokersEnabled(bool value)
    {
      mEnabled = value;

      ReadOnlyCollection<Component> invokersCopy
        = new ReadOnlyCollection<Component>(mInvokers);

      foreach (Component invoker in invokersCopy)
      {
        if (invoker is Control)
        {
          ((Control)invoker).Enabled = value;
        }
        else
        {
          ((ToolStripItem)invoker).Enabled = value;
        }
      }
    }

    /// <summary>
    /// Add UI control as invoker to the command
    /// </summary>
    /// <param name="invoker">New invoker</param>
    public void InvokerAdd(Control control)
    {
      // The duplicate check keeps a second Click subscription from being attached when the same
      // control is added twice.
      if (!mInvokers.Contains(control))
      {
        mInvokers.Add(control);
        control.Click += new EventHandler(OnInvokerClick);
      }
    }

    
    /// <summary>
    /// Add UI tool strip control as invoker to the command
    /// </summary>
    /// <param name="invoker">New invoker</param>
    public void InvokerAdd(ToolStripItem control)
    {
      // There is no duplicate check here. A repeated add throws before any event is subscribed.
      mInvokers.Add(control);

      // The type must match exactly. A split button fires the command from its button part only,
      // so opening its drop-down does not execute it.
      if (control.GetType().Equals(typeof(ToolStripSplitButton)))
      {
        (control as ToolStripSplitButton).ButtonClick += new EventHandler(OnInvokerClick);
        return;
      }

      control.Click += new EventHandler(OnInvokerClick);
    }

    /// <summary>
    /// Remove UI control invoker from the command
    /// </summary>
    /// <param name="control">Invoker to remove</param>
    public void InvokerRemove(Control control)
    {
      // Removing an equal delegate detaches the one added earlier. A control that was never added
      // is ignored by both calls.
      control.Click -= new EventHandler(OnInvokerClick);
      mInvokers.Remove(control);
    }

    /// <summary>
    /// Remove UI control invoker from the command
    /// </summary>
    /// <param name="control">Invoker to remove</param>
    public void InvokerRemove(ToolStripItem control)
    {
      // A split button was subscribed through its button part.
      if (control.GetType().Equals(typeof(ToolStripSplitButton)))
      {
        (control as ToolStripSplitButton).ButtonClick -= new EventHandler(OnInvokerClick);
      }
      control.Click -= new EventHandler(OnInvokerClick);
      mInvokers.Remove(control);
    }

    /// <summary>
    /// Raise event Action of this command.
    /// </summary>
    public void Execute()
    {
      // Without a clicked control, the command itself is passed on as the sender.
      OnInvokerClick(this, EventArgs.Empty);
    }

    /// <summary>
    /// Raise event Action of this command.
    /// </summary>
    /// <param name="sender">This command</param>
    /// <param name="e">Event arguments</param>
    public void Execute(object sender, EventArgs e)
    {
      OnInvokerClick(sender, e);
    }

    /// <summary>
    /// Throw "Command action" event
    /// </summary>
    /// <param name="sender">Command invoker (button)</param>
    /// <param name="e">Event arguments</param>
    private void OnInvokerClick(object sender, EventArgs e)
    {
      // The args carry the command name so one handler method can serve several commands. The
      // sender passed on is the invoker, not the command.
      CommandEventArgs ce = new CommandEventArgs(Name, sender, e);

      if (Action != null)
      {
        Action(sender, ce);
      }
    }

    /// <summary>
    /// Destructor
    /// </summary>
    ~Command()
    {
      this.Dispose(false);
    }
    #region IDisposable Members

    /// <summary>
    /// Dispose command data
    /// </summary>
    public void Dispose()
    {
      this.Dispose(true);
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Release all unmanaged and managed resources managed by command
    /// </summary>
    /// <param name="disposing">True - if call from Dispose(). False - if call destructor</param>
    protected virtual void Dispose(bool disposing)
    {
      if (disposing)
      {
        // This only drops the references. Click subscriptions stay on the controls, so clicks
        // still raise Action unless InvokerRemove is called first.
        mInvokers.Clear();
      }
    }
    #endregion
  }

  /// <summary>
  /// Collection of commands
  /// </summary>
  public class CommandCollection : KeyedCollection<string, Command>
  {
    protected override string GetKeyForItem(Command item)
    {
      // The name is the key, so adding a second command with the same name throws
      // ArgumentException.
      return item.Name;
    }
  }

  /// <summary>
  /// Command event arguments.
  /// Event arguments send after a command invoked.
  /// </summary>
  public class CommandEventArgs : EventArgs
  {
    private EventArgs mEventArgs;
    private string mCommandName;
    private object mInvoker;

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="name">Command name</param>
    /// <param name="invoker">Command invoker object</param>
    /// <param name="eventArgs">Command invoking event arguments</param>
    public CommandEventArgs(string name, object invoker, EventArgs eventArgs)
    {
      mInvoker = invoker;
      mCommandName = name;
      mEventArgs = eventArgs;
    }

    /// <summary>
    /// Command invoker object (control)
    /// </summary>
    public object Invoker
    {
      get { return mInvoker; }
    }

    /// <summary>
    /// Command name
    /// </summary>
    public string CommandName
    {
      get { return mCommandName; }      
    }

    /// <summary>
    /// Command invoking event arguments: For button is EventsArgs
    /// </summary>
    public EventArgs EventArguments
    {
      get { return mEventArgs; }
    }
  }
}
