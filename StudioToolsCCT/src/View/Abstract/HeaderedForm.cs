/*
 * Forms built on this dock content report changes through their DataChanged event, passing an
 * element and a mode. Each form also handles its own event: for the header-update mode it rebuilds
 * its tab and window caption from FormName, the element's file name or name, and an asterisk when
 * the element is modified.
 */
namespace Studio.Tools.CCT.View.Abstract
{
  using System;
  using System.Windows.Forms;
  using Studio.Tools.CCT.Data.Interface;
  using WinFormsUI.Docking;

  public class HeaderedForm : DockContent
  {
    public const string mModifyAsterix = "*";

    public event EventHandler<DataModificationArgs> DataChanged;

    public HeaderedForm()
      : base()
    {
      // Subscribing here means the event always has this handler, so RaiseDataChanged can invoke
      // it without a null check.
      DataChanged += new EventHandler<DataModificationArgs>(DataChanged_handler);
    }

    public void RaiseDataChanged(IStoredInFileElement element, eDataModificationMode mode)
    {
      if (element == null)
      {
        return;
      }

      DataChanged(this, new DataModificationArgs(element, mode));
    }

    private void DataChanged_handler(object sender, DataModificationArgs e)
    {
      // Only eUpdateHeader changes anything here; other modes reach only outside subscribers.
      switch (e.Mode)
      {
        case eDataModificationMode.eUpdateHeader:
          UpdateWindowHeader(e.Element);
          break;
      }
    }

    protected void UpdateWindowHeader(IStoredInFileElement element)
    {
      string modifyAsterix = string.Empty;
      string format = "{0}";
      string name = string.Empty;

      if (element != null)
      {
        if (element.Modified)
        {
          modifyAsterix = mModifyAsterix;
        }

        // Example: FormName "Editor", empty file name, Name "Doc1", modified gives "Editor
        // [Doc1]*"; with no element the caption is just FormName.
        format = "{0} [{1}]{2}";

        name = element.FileName;
        if (string.IsNullOrEmpty(name))
        {
          name = element.Name;
        }
      }

      TabText = string.Format(format, FormName, name, modifyAsterix);
      this.Text = TabText;
    }

    /// <summary>
    /// Subclasses override this to set the caption prefix.
    /// </summary>
    protected virtual string FormName
    {
      get
      {
        return "HeaderedFormName";
      }
    }
  }

  public class DataModificationArgs : EventArgs
  {
    private IStoredInFileElement mElement;
    private eDataModificationMode mMode;

    public IStoredInFileElement Element
    {
      get { return mElement; }
    }

    public eDataModificationMode Mode
    {
      get { return mMode; }
    }

    public DataModificationArgs(IStoredInFileElement element, eDataModificationMode mode)
    {
      mElement = element;
      mMode = mode;
    }
  }
}
