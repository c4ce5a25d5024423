namespace Studio.Tools.CCT.View.Commands
{
  using System;
  using System.Collections.Generic;
  using System.ComponentModel;
  using System.Reflection;
  using System.Windows.Forms;

  /// <summary>
  /// Command manager. Singleton
  /// </summary>
  public static class CommandManager
  {
    /// <summary>
    /// All commands handlers groupded by command name
    /// </summary>
    private static readonly Dictionary<string, List<CommandHandlerInfo>> mHandlers;

    /// <summary>
    /// All command manager commands 
    /// </summary>
    private static readonly CommandCollection mCommands;

    /// <summary>
    /// Static constructor
    /// </summary>
    static CommandManager()
    {
      // The static constructor runs before any member is used, so "ChangeLanguage" always exists.
      // It is also the only command registered here.
      mHandlers = new Dictionary<string, List<CommandHandlerInfo>>();
      mCommands = new CommandCollection();

      RegisterCommand(new Command("ChangeLanguage"));
    }

    /// <summary>
    /// All commands of manager. (ReadOnly collection)
    /// </summary>
    public static CommandCollection Commands
    {
      get { return mCommands; }
    }

    /// <summary>
    /// Commands handlers
    /// </summary>
    private static Dictionary<string, List<CommandHandlerInfo>> Handlers
    {
      get { return mHandlers; }
    }

    #region Commands management
    /// <summary>
    /// Register new command. Command names must be unique in command manager
    /// </summary>
    /// <param name="command">Unique command</param>
    public static void RegisterCommand(Command command)
    {
      // The collection rejects a duplicate name before the handler list is created, so both tables
      // stay in step when registration throws.
      Commands.Add(command);

      Handlers.Add(command.Name, new List<CommandHandlerInfo>());

      // Every registered command routes Action here, which dispatches to the attributed handler
      // methods.
      command.Action += new EventHandler<CommandEventArgs>(OnCommandAction);
    }

    /// <summary>
    /// Unregister command by name. All handlers of the command are removed too
    /// </summary>
    /// <param name="commandName">Command name</param>
    public static void UnregisterCommand(string commandName)
    {
      // Unknown names are ignored.
      if (Commands.Contains(commandName))
      {
        Commands[commandName].Action -= new EventHandler<CommandEventArgs>(OnCommandAction);
        Commands.Remove(commandName);

        Handlers[commandName].Clear();
        Handlers.Remove(commandName);
      }
    }
    #endregion

    #region Command action
    /// <summary>
    /// Invoke all the handlers for this command
    /// </summary>
    /// <param name="sender">Command</param>
    /// <param name="e">Command arguments</param>
    private static void OnCommandAction(object sender, CommandEventArgs e)
    {
      List<CommandHandlerInfo> handlers = null;

      try
      {
        // A missing name throws KeyNotFoundException, which is swallowed and treated as having no
        // handlers.
        handlers = Handlers[e.CommandName];
      }
      catch
      {
      }

      if (handlers == null)
      {
        return;
      }

      // Handlers must not register or unregister handlers for the running command. Changing the
      // list during this loop throws InvalidOperationException.
      try
      {
        // Raise all handlers for this command
        foreach (CommandHandlerInfo handlersInfo in handlers)
        {
          object[] parameters = new object[] { sender, e };

          // The target method must take (object, CommandEventArgs). Exceptions thrown inside it
          // arrive wrapped in TargetInvocationException, and the first failure stops the remaining
          // handlers.
          handlersInfo.MethodInfo.Invoke(handlersInfo.MethodObject, parameters);
        }
      }
      catch (Exception)
      {
        // A bare throw keeps the original stack trace.
        throw;
      }
    }

    /// <summary>
    /// Add all methods of the subscriber that  metnod marked as CommandHandlerAttribute
    /// </summary>
    /// <param name="routine">Command  handlers container object</param>
    public static void RegisterHandlers(object routine)
    {
      // Processed class type
      Type type = routine.GetType();
      // All methods of the type
      MethodInfo[] methodsInfo = type.GetMethods();

      // GetMethods returns only public methods, including inherited ones, so attributes on
      // non-public methods are never registered.
      foreach (MethodInfo method in methodsInfo)
      {
        // Get method attributes - CommandHandlerAttribute
        CommandHandlerAttribute[] attributes = method.GetCustomAttributes(typeof(CommandHandlerAttribute), true) as CommandHandlerAttribute[];
        // If attributed is found
        if (attributes != null)
        {
          // Iterate all attributes
          foreach (CommandHandlerAttribute attribute in attributes)
          {
            // Create handler
            CommandHandlerInfo handler = new CommandHandlerInfo(method, routine);
            // Add handler grouped mby command name
            Handlers[attribute.CommandName].Add(handler);
          }
        }
      }
    }

    /// <summary>
    /// Remove all handlers (or methods) of the subscriber that had been added to command manager
    /// </summary>
    /// <param name="routine">Command  handlers container object</param>
    public static void UnregisterHandlers(object routine)
    {
      // Processed class type
      Type type = routine.GetType();
      // All methods of the type
      MethodInfo[] methodsInfo = type.GetMethods();

      foreach (MethodInfo method in methodsInfo)
      {
        // Get method attributes - CommandHandlerAttribute
        CommandHandlerAttribute[] attributes
          = method.GetCustomAttributes(typeof(CommandHandlerAttribute), true) as CommandHandlerAttribute[];

        // If attributed is found
        if (attributes != null)
        {
          // Iterate all attributes
          foreach (CommandHandlerAttribute attribute in attributes)
          {
            // Find the registered handler
            CommandHandlerInfo handler = FindByAttr(Handlers[attribute.CommandName], method, routine);

            // A method registered for another object, or never registered, is left untouched.
            if (handler != null)
            {
              handler.IsNotNeeded = true;
            }

            RemoveNotNecessaryHandlers(attribute.CommandName);
          }
        }
      }
    }

    /// <summary>
    /// Remove handler marked to remove
    /// </summary>
    /// <param name="commandName">Command name</param>
    private static void RemoveNotNecessaryHandlers(string commandName)
    {
      // All handlers grouped by command name
      for (int i = 0; i < Handlers[commandName].Count; i++)
      {
        if (Handlers[commandName][i].IsNotNeeded)
        {
          Handlers[commandName].RemoveAt(i);
        }
      }
    }
    /// <summary>
    /// Find command handler
    /// </summary>
    /// <param name="list">Handlers</param>
    /// <param name="methodInfo">Method info</param>
    /// <param name="routine">Container object</param>
    /// <returns>Handler or null</returns>
    private static CommandHandlerInfo FindByAttr(List<CommandHandlerInfo> list, MethodInfo methodInfo, object routine)
    {
      foreach (CommandHandlerInfo handlerInfo in list)
      {
        // The object match uses Equals, so an override of Equals decides which instance's handler
        // is treated as found.
        if (handlerInfo.MethodInfo.Equals(methodInfo) && handlerInfo.MethodObject.Equals(routine))
        {
          return handlerInfo;
        }
      }

      return null;
    }
    #endregion
  }
}
