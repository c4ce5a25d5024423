namespace Studio.Tools.CCT.View.Commands
{
  using System.Reflection;

  /// <summary>
  /// Handler is a method with attributes CommandHandlerAttribute 
  /// </summary>
  internal class CommandHandlerInfo
  {
    /// <summary>
    /// Pairs a handler method with the object it is invoked on. That object is the one passed to
    /// RegisterHandlers.
    /// </summary>
    private MethodInfo mMethodInfo;
    private object mMethodObject;
    /// <summary>
    /// Set by UnregisterHandlers so matching entries can be removed afterwards in a separate pass
    /// over the list.
    /// </summary>
    private bool mIsNotNeeded;

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="methodInfo">Method reflection information</param>
    public CommandHandlerInfo(MethodInfo methodInfo, object methodObject)
    {
      this.mMethodInfo = methodInfo;
      this.mMethodObject = methodObject;
    }

    public MethodInfo MethodInfo
    {
      get { return mMethodInfo; }
    }

    public object MethodObject
    {
      get { return mMethodObject; }
    }

    /// <summary>
    /// Mark thist method as not neede
    /// </summary>
    public bool IsNotNeeded
    {
      get { return mIsNotNeeded; }
      set { mIsNotNeeded = value; }
    }
  }
}
