/*
 * Shows the curves of a CurveDocument as rows in a checkbox list view and plots the checked ones,
 * together with their shadow curves, on a ZedGraph pane. The document's CurveListChange event
 * drives the view: mDocument_CurveListChange adds, removes and rewrites rows and updates plotted
 * LineItems, and every row and LineItem carries its Curve in Tag so each side can find the other.
 * Selecting a row sets the document's CurrentSelection and the private Curve property, and most
 * menu commands act on that curve. Saving runs through SaveCurve and SaveAsCurve, which keep the
 * target curve and mode in mSavedCurve and mSaveMode while the save dialog's FileOk handler and
 * SetSaveStrategyAndCallSave choose a writer by file extension and write the file. Other menus
 * open, create and print curves, extract curves from a device through a communication presenter,
 * send the selected curve and switch the interface language.
 */
namespace Studio.Tools.CCT.View.GraphView
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.IO;
    using System.Windows.Forms;
    using Studio.Tools.CCT.Data;
    using Studio.Tools.CCT.Data.FileOperations;
    using Studio.Tools.CCT.Interface;
    using Studio.Tools.CCT.View.Abstract;
    using Studio.Tools.CCT.View.Commands;
    using Studio.Tools.CCT.View.FormulaView;
    using Studio.Tools.CCT.View.InfoView;
    using UserCurveTool.Languages;
    using WinFormsUI.Docking;
    using ZedGraph;
    using CommunicationPresenter = Communication.CommunicationPresenter;

    /// <summary>
    /// Docked content window that is also an IView; the constructor registers it with
    /// CommandManager so attributed handlers such as OnChangeLanguage receive commands.
    /// </summary>
    public class CurveGraphForm : DockContent, IView
    {
        /// <summary>
        /// Backing field of the lazily built CurveInfoForm property; it stays null until the
        /// property is first read, so OnClosing and OnChangeLanguage test this field and not the
        /// property to avoid creating the form.
        /// </summary>
        private CurveInfoForm pCurveInfoForm;
        /// <summary>
        /// The CurveListChange handler is attached to the document passed to the constructor; the
        /// Document setter replaces this reference but moves no subscription.
        /// </summary>
        private CurveDocument mDocument;
        /// <summary>
        /// Backing field of the Curve property, the curve of the selected list row or null.
        /// </summary>
        private Curve mCurve;
        /// <summary>
        /// Curve being written; set by SaveCurve and SaveAsCurve only for the span of one save and
        /// reset to null afterwards, and read by saveFileDialog1_FileOk and
        /// SetSaveStrategyAndCallSave.
        /// </summary>
        private Curve mSavedCurve;
        /// <summary>
        /// Save mode of the save in progress, eNone between saves; the FileOk handler uses it to
        /// add a missing extension and SetSaveStrategyAndCallSave uses it to choose between product
        /// and user writers.
        /// </summary>
        private FileOperations.eSaveMode mSaveMode;
        /// <summary>
        /// Set while Curveslist_ItemCheck refreshes the row or puts its check back, so those
        /// changes pass.
        /// </summary>
        private bool mRefreshingCheckedRow;

        /// <summary>
        /// The document subscription is made before InitializeComponent, so the document must not
        /// report a change until the controls exist.
        /// </summary>
        public CurveGraphForm(CurveDocument document)
        {
            pCurveInfoForm = null;
            mCurve = null;
            mSavedCurve = null;
            mSaveMode = FileOperations.eSaveMode.eNone;
            mDocument = document;
            mDocument.CurveListChange += mDocument_CurveListChange;
            InitializeComponent();

            // language
            InitializeLanguageItems();

            // disable not implemented functions
            mContextMenu_ShowDetails.Visible = false;
            mContextMenu_Close.Visible = false;
            toolStripSeparator2.Visible = false;
            zg1.GraphPane.Title.FontSpec.IsAntiAlias = true;

            // Save, Save As and Close Curve start disabled; the Curve setter enables them once a
            // row is selected.
            SetButtons(false);
            // Registration lets CommandManager call methods marked with CommandHandler, such as
            // OnChangeLanguage.
            CommandManager.RegisterHandlers(this);

            if (!DesignMode)
            {
                // Replaces the designer's default English texts with those of the current
                // language.
                ChangeLanguage(LanguageResources.Manager);
            }
        }

        /// <summary>
        /// Adds one entry per available language to the Language menu, with the language key in Tag
        /// and the entry of the current language checked; changeLanguageItemClick reads the key
        /// back from Tag.
        /// </summary>
        private void InitializeLanguageItems()
        {
            string currentLanguage = LanguageResources.Language;
            foreach (
                var languageItem in LanguageResources.AvailableLanguages)
            {
                var item = new ToolStripMenuItem(languageItem.Value);
                item.Tag = languageItem.Key;
                menuItem_Language.DropDownItems.Add(item);
                // The object Equals compares the current language string with the Tag, which holds
                // the same key string, so exactly the matching entry is checked.
                item.Checked = currentLanguage.Equals(item.Tag);
                item.Click += changeLanguageItemClick;
            }
            // With a single language its only entry is disabled, since choosing it could change
            // nothing.
            if (1 == menuItem_Language.DropDownItems.Count)
            {
                menuItem_Language.DropDownItems[0].Enabled = false; // disable language menu
            }
        }

        #region Getter and Setter

        /// <summary>
        /// Setting the curve also enables or disables Save, Save As and Close Curve through
        /// SetButtons, so the menu state follows the selection: a null value disables all three.
        /// </summary>
        private Curve Curve
        {
            get
            {
                return mCurve;
            }

            set
            {
                mCurve = value;
                if (null != mCurve)
                {
                    SetButtons(true);
                }
                else
                {
                    SetButtons(false);
                }
            }
        }

        /// <summary>
        /// Creates the info form on first read and subscribes to its DataChanged event; if
        /// construction throws, the exception is swallowed, the property returns null and the next
        /// read tries again.
        /// </summary>
        private CurveInfoForm CurveInfoForm
        {
            get
            {
                if (null == pCurveInfoForm)
                {
                    try
                    {
                        pCurveInfoForm = new CurveInfoForm(mDocument, this);
                        // This subscription is how header updates raised through the info form
                        // come back to pCurveInfoForm_DataChanged.
                        pCurveInfoForm.DataChanged += pCurveInfoForm_DataChanged;
                    }
                    catch (Exception)
                    {
                    }
                }
                return pCurveInfoForm;
            }
        }

        /// <summary>
        /// Handles only eUpdateHeader for a Curve element: every row holding that curve gets its
        /// name column rewritten, with a trailing asterisk while the curve is modified.
        /// </summary>
        private void pCurveInfoForm_DataChanged(object sender, DataModificationArgs e)
        {
            var curve = e.Element as Curve;
            if (null == curve) return;

            eDataModificationMode mode = e.Mode;
            switch (mode)
            {
                case eDataModificationMode.eUpdateHeader:
                    {
                        foreach (ListViewItem item in Curveslist.Items)
                        {
                            if (item.Tag as Curve != curve)
                                continue;

                            item.SubItems[0].Text = GetCurveNameTextByModify(curve);
                            // Setting Checked false and then true raises ItemChecked twice, which
                            // erases the curve and plots it again, so the graph picks up the
                            // changed data; unchecked rows stay off the graph.
                            if (item.Checked)
                            {
                                item.Checked = false;
                                item.Checked = true;
                            }
                        }
                    }
                    break;
            }
        }

        #endregion

        #region "Document"

        public CurveDocument Document
        {
            get
            {
                return mDocument;
            }

            set
            {
                mDocument = value;
            }
        }
        #endregion

        #region Events

        #region CurveShowingChange
        /// <summary>
        /// This event appears when a curve changes showing view
        /// </summary>
        public event EventHandler<CurveShowingChangedEventArgs> CurveShowingChange;
        #endregion

        #region CurvePointDoubleClicked
        /// <summary>
        /// This event appears when a curve point is double-clicked in a graph panel.
        /// </summary>
        public event EventHandler<CurvePointDoubleClickedEventArgs> CurvePointDoubleClicked;
        #endregion
        #endregion

        #region Event Raising

        #region CurveShowingChange
        private void RaiseCurveShowingChanged(Curve changedCurve)
        {
            if (null == changedCurve)
                return;
            CurveShowingChange(this, new CurveShowingChangedEventArgs(changedCurve));
        }
        #endregion

        #region CurvePointDoubleClicked
        /// <summary>
        /// Drops the call for a null curve or a negative index, so a point lookup that found
        /// nothing (index -1) never reaches subscribers.
        /// </summary>
        private void RaiseCurvePointDoubleClicked(Curve cv, int idx)
        {
            if (null == cv)
                return;
            if (0 > idx)
                return;
            CurvePointDoubleClicked(this, new CurvePointDoubleClickedEventArgs(cv, idx));
        }
        #endregion
        #endregion

        #region Menu Items

        /// <summary>
        /// Same action as the list's New Curve context entry: adds an empty curve created by hand.
        /// </summary>
        private void mNewDataPoints_MenuTSMI_Click(object sender, EventArgs e)
        {
            ContextMenu_NewCurve_Click(sender, e);
        }

        /// <summary>
        /// Any exception from the dialog or from loading is swallowed here; load errors inside
        /// AddNewCurveFromFileToDocument are already reported by their own message boxes.
        /// </summary>
        private void OpenUserCurveMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                DialogResult result = openCurveDialog1.ShowDialog(this);
                if (DialogResult.OK == result)
                {
                    AddNewCurveFromFileToDocument(openCurveDialog1.FileName);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Opens the formula form with ParentOpensFile true; the New &gt; Formula and Show Formula
        /// Editor paths pass false.
        /// </summary>
        private void formulaToolStripMenuItem_Click(object sender, EventArgs e)
        {
            bool ParentOpensFormula = true;
            startCurveFormulaForm(ParentOpensFormula);
        }

        /// <summary>
        /// Creates a curve, points it at the file, reads it and only then adds it to the document,
        /// so a file that fails to read never appears in the list. Returns the added curve, or null
        /// after showing an error when the path cannot be split or Read returns nonzero.
        /// </summary>
        private Curve AddNewCurveFromFileToDocument(string fileFullPath)
        {
            Curve newCurve = mDocument.NewCurve();
            try
            {
                // Path parsing throws for malformed paths; that case shows InternalError and
                // returns before anything is read.
                newCurve.FileName = Path.GetFileName(fileFullPath);
                newCurve.FileDir = Path.GetDirectoryName(fileFullPath);
            }
            catch (Exception)
            {
                // internal error
                ShowMessageBoxAsError(this, LanguageResources.GetString("InternalError"));
                return null;
            }

            string message = string.Empty;
            bool isMessageAnError = true;
            // Read reports through its return value: 0 is success, -20 a bad number of points, -10
            // a header error, and any other value an opening error shown with the curve's
            // FilePath.
            int readResult = newCurve.Read();
            switch (readResult)
            {
                case -20:
                    message = LanguageResources.GetString("InvalidNumberOfPoints");
                    break;
                case -10:
                    // The header error text is formatted with the code itself, so the user sees
                    // -10.
                    message = string.Format(LanguageResources.GetString("ErrorDuringHeaderReading"), readResult.ToString());
                    break;
                case 0:
                    isMessageAnError = false;
                    break;
                default:
                    message = string.Format(LanguageResources.GetString("ErrorDuringOpeningFile"), newCurve.FilePath);
                    break;
            }

            // A nonzero read result shows the message chosen above as an error and returns null,
            // leaving the document unchanged.
            if (0 != readResult)
            {
                if (isMessageAnError)
                {
                    ShowMessageBoxAsError(this, message);
                    return null;
                }
                else
                {
                    ShowMessageBoxAsWarning(this, message);
                }
            }

            // The source type decides which file link the curve keeps. A .crv source loses its
            // directory and extension, so "C:\c\a.crv" ends with FileName "a" and empty FileDir,
            // and a later Save therefore goes through the Save As dialog; a .csv source keeps both
            // parts; any other source keeps neither.
            switch (newCurve.SourceType)
            {
                case Curve.CurveSourceType.CrvFile:
                    newCurve.FileDir = string.Empty;
                    try
                    {
                        newCurve.FileName = Path.GetFileNameWithoutExtension(newCurve.FileName);
                    }
                    catch (Exception)
                    {
                        newCurve.FileName = string.Empty;
                    }
                    break;
                case Curve.CurveSourceType.CsvFile:
                    break;
                default:
                    newCurve.FileDir = string.Empty;
                    newCurve.FileName = string.Empty;
                    break;
            }

            // The curve joins the document before its shadow is rebuilt and interpolated; the
            // returned curve is what UploadCurveFromRelayByPresenter checks for success.
            mDocument.AddCurve(newCurve);
            mDocument.UpdateCurveShadowAndInterpolate(newCurve);
            return newCurve;
        }

        /// <summary>
        /// The filter strings are built once, when the type is initialised, from the language
        /// active then; a later language switch does not rebuild them. Each is a sequence of
        /// description|pattern pairs as SaveFileDialog.Filter expects.
        /// </summary>
        public static string sUserViewFiles_filter = string.Format("{0} (*.csv)|*.csv|{1} (*.*)|*.*", LanguageResources.GetString("CSVfiles"), LanguageResources.GetString("AllFiles"));
        /// <summary>
        /// The product filter lists .crv first and then appends the whole user filter, giving .crv,
        /// .csv and all files.
        /// </summary>
        public static string sProductViewFiles_filter = string.Format("{0} (*.crv)|*.crv|{1}", LanguageResources.GetString("CurveFiles"), sUserViewFiles_filter);
        public static string sDccFiles_filter = string.Format("{0} (*.dcc)|*.dcc|{1} (*.*)|*.*", LanguageResources.GetString("DccFiles"), LanguageResources.GetString("AllFiles"));

        /// <summary>
        /// Chooses what a save menu entry writes: the UserCurve and DDC values act on the selected
        /// curve itself, the ProductCurve values on its shadow curve.
        /// </summary>
        private enum SaveOperationEnum
        {
            UserCurve_Save = 0,
            UserCurve_SaveAs = 1,
            ProductCurve_Save = 2,
            ProductCurve_SaveAs = 3,
            DDC_SaveAs = 4
        }

        /// <summary>
        /// Each save menu handler maps to one SaveOperationEnum value and leaves all checks and
        /// messages to SaveCurve.
        /// </summary>
        private void saveAsUserViewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SaveCurve(SaveOperationEnum.UserCurve_SaveAs);
        }

        private void saveProductViewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SaveCurve(SaveOperationEnum.ProductCurve_Save);
        }

        private void saveAsProductViewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SaveCurve(SaveOperationEnum.ProductCurve_SaveAs);
        }

        private void saveAsDccFileToolStripMenuItem_Click_1(object sender, EventArgs e)
        {
            SaveCurve(SaveOperationEnum.DDC_SaveAs);
        }

        private void saveUserViewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SaveCurve(SaveOperationEnum.UserCurve_Save);
        }

        /// <summary>
        /// Runs inside saveCurveDialog1.ShowDialog when the user accepts a name, and is where the
        /// file is actually written, using the curve and mode that SaveAsCurve stored before
        /// opening the dialog. saveCurveDialogOnlyFileName has no such handler and only collects a
        /// path.
        /// </summary>
        private void saveFileDialog1_FileOk(object sender, CancelEventArgs e)
        {
            #region try to corect the api result with a special filter
            Curve curve = mSavedCurve;
            try
            {
                // The chosen name and directory are stored on the curve before writing, so the
                // curve keeps the new path even when the write below fails.
                curve.FileName = Path.GetFileName(saveCurveDialog1.FileName);
                curve.FileDir = Path.GetDirectoryName(saveCurveDialog1.FileName);
            }
            catch (Exception)
            {
                // internal error
                ShowMessageBoxAsError(this, LanguageResources.GetString("InternalError"));
                return;
            }

            // A name typed without an extension (the all-files filter adds none) gets the one of
            // the save mode; user curves get ".csv". That extension then decides the writer in
            // SetSaveStrategyAndCallSave.
            string ext = Path.GetExtension(curve.FileName);
            if (string.IsNullOrEmpty(ext))
            {
                switch (mSaveMode)
                {
                    case FileOperations.eSaveMode.eAsProductCurve:
                        curve.FileName = curve.FileName + ".crv";
                        break;
                    case FileOperations.eSaveMode.eAsDccFile:
                        curve.FileName = curve.FileName + ".dcc";
                        break;
                    default:
                        curve.FileName = curve.FileName + ".csv";
                        break;
                }
            }
            #endregion

            // A failed write only shows a message; e.Cancel is left alone, so the dialog closes
            // and SaveAsCurve still sees DialogResult.OK.
            int result = SetSaveStrategyAndCallSave();
            if (0 != result)
            {
                System.Windows.Forms.MessageBox.Show(LanguageResources.GetString("SavingFailed"), LanguageResources.GetString("Error"),
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
            }
        }

        #region Save/SaveAs methods
        /// <summary>
        /// Public entry that saves the selected curve's shadow in place, falling back to the Save
        /// As dialog when the shadow has no directory.
        /// </summary>
        public int SaveProductCurve()
        {
            return SaveCurve(SaveOperationEnum.ProductCurve_Save);
        }

        /// <summary>
        /// Returns -1 for a null curve and for a curve that has a directory and no changes, without
        /// asking. Otherwise asks Yes/No/Cancel: Cancel gives 1, No gives 0 and Yes gives the
        /// result of saving as a user curve (0 written, 1 dialog cancelled, -1 or other codes on
        /// failure). Callers abort only on a positive result.
        /// </summary>
        private int SaveCurveIfRequired(Curve curve)
        {
            int result = -1;
            if (null == curve)
            {
                return result;
            }

            // An empty FileDir means the curve has no file to go back to, so such a curve is asked
            // about even when unmodified.
            if (!string.IsNullOrEmpty(curve.FileDir)
                &&!curve.Modified)
            {
                return result;
            }

            string message = string.Format("{0}\n\n{1}:\t{2}\n{3}:\t{4}"
                , LanguageResources.GetString("UserCurveIsChanged")
                , LanguageResources.GetString("UserCurve"), curve.Name
                , LanguageResources.GetString("FileName"), curve.FileName);
            string caption = LanguageResources.GetString("Saving");
            DialogResult selectedAnswer = MessageBox.Show(this, message, caption
                , MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);

            switch (selectedAnswer)
            {
                case DialogResult.Cancel:
                    result = 1;
                    break;
                case DialogResult.Yes:
                    // Yes saves in user mode; a curve without a directory gets the Save As dialog,
                    // whose Cancel returns 1 and so aborts the caller's close.
                    result = SaveCurve(curve, FileOperations.eSaveMode.eAsUserCurve);
                    break;
                case DialogResult.No:
                default:
                    result = 0;
                    break;
            }

            return result;
        }

        /// <summary>
        /// Runs two switches: the first handles the operations on the selected curve and clears
        /// mainCurve for product operations, the second saves the shadow curve and clears
        /// shadowCurve for the rest. For ProductCurve_Save with a shadow present, the first switch
        /// sets mainCurve false, the check below passes, the shadow is saved and a result of 0
        /// clears the shadow's Modified flag.
        /// </summary>
        private int SaveCurve(SaveOperationEnum saveOperationEnum)
        {
            bool mainCurve = true;
            bool shadowCurve = true;

            #region Check whether save or either save as
            int result = -1;
            if (null == Curve)
            {
                ShowMessageBoxAsWarning(this, LanguageResources.GetString("NothingToSave"));
                return result;
            }

            switch (saveOperationEnum)
            {
                case SaveOperationEnum.UserCurve_Save:
                    result = SaveCurve(Curve, FileOperations.eSaveMode.eAsUserCurve);
                    break;
                case SaveOperationEnum.UserCurve_SaveAs:
                    result = SaveAsCurve(Curve, FileOperations.eSaveMode.eAsUserCurve);
                    break;
                case SaveOperationEnum.DDC_SaveAs:
                    result = SaveAsCurve(Curve, FileOperations.eSaveMode.eAsDccFile);
                    break;
                default:
                    mainCurve = false;
                    break;
            }

            // Product operations need a shadow curve; without one the user is warned and -1 is
            // returned.
            if ((!mainCurve) && (null == Curve.ShadowCurve))
            {
                ShowMessageBoxAsWarning(this, LanguageResources.GetString("NothingToSave"));
                return result;
            }

            switch (saveOperationEnum)
            {
                case SaveOperationEnum.ProductCurve_Save:
                    result = SaveCurve(Curve.ShadowCurve, FileOperations.eSaveMode.eAsProductCurve);
                    break;
                case SaveOperationEnum.ProductCurve_SaveAs:
                    result = SaveAsCurve(Curve.ShadowCurve, FileOperations.eSaveMode.eAsProductCurve);
                    break;
                default:
                    shadowCurve = false;
                    break;
            }
            #endregion

            // On the dialog path 0 means the user accepted the dialog; a write failure inside the
            // FileOk handler has already been reported there.
            if (0 == result)
            {
                Curve updatedCurve = null;
                if (mainCurve)
                {
                    updatedCurve = Curve;
                }
                else if (shadowCurve)
                {
                    updatedCurve = Curve.ShadowCurve;
                }
                else
                {
                    throw new Exception("Saving the curve: Internal error.");
                }

                updatedCurve.Modified = false;
                if (updatedCurve.IsUserCurve)
                {
                    // eUpdateHeader is the mode pCurveInfoForm_DataChanged handles, so the row
                    // loses its modified asterisk; reading CurveInfoForm creates the info form if
                    // it does not exist yet.
                    CurveInfoForm.RaiseDataChanged(updatedCurve, eDataModificationMode.eUpdateHeader);
                }
            }
            // Only negative results get the failure box; 1, a cancelled dialog, returns quietly.
            if (0 > result)
            {
                ShowMessageBoxAsError(this, LanguageResources.GetString("SavingFailed"));
            }
            return result;
        }

        /// <summary>
        /// A curve with a directory is written straight to FileName in FileDir with the writer its
        /// extension selects; a curve without one goes to the Save As dialog. mSavedCurve and
        /// mSaveMode are set around the direct write and reset afterwards.
        /// </summary>
        public int SaveCurve(Curve curve, FileOperations.eSaveMode mode)
        {
            int result = 0;
            if (string.IsNullOrEmpty(curve.FileDir))
            {
                result = SaveAsCurve(curve, mode);
            }
            else
            {
                mSavedCurve = curve;
                mSaveMode = mode;

                result = SetSaveStrategyAndCallSave();

                mSaveMode = FileOperations.eSaveMode.eNone;
                mSavedCurve = null;
            }

            return result;
        }

        /// <summary>
        /// Stores the curve and mode for the FileOk handler, proposes a file name, sets the filter
        /// for the mode and shows the dialog; the writing happens inside ShowDialog through
        /// saveFileDialog1_FileOk. Returns 0 for OK, 1 for Cancel and -1 for any other dialog
        /// result, and clears the stored curve and mode once the dialog has closed.
        /// </summary>
        private int SaveAsCurve(Curve curve, FileOperations.eSaveMode mode)
        {
            int result = 0;

            mSavedCurve = curve;
            mSaveMode = mode;

            string curveFileName = curve.FilePath;
            try
            {
                // Drops the extension of the current path, so "C:\c\a.csv" proposes "a"; when the
                // path is empty or cannot be split, the exception leaves an empty name and the
                // curve's Name is proposed instead.
                curveFileName = Path.Combine(Path.GetDirectoryName(curveFileName), Path.GetFileNameWithoutExtension(curveFileName));
            }
            catch (Exception)
            {
                curveFileName = string.Empty;
            }
            if (string.IsNullOrEmpty(curveFileName))
            {
                curveFileName = curve.Name;
            }

            // A mode outside these three keeps whatever filter the dialog had from its previous
            // use.
            switch (mode)
            {
                case FileOperations.eSaveMode.eAsUserCurve:
                    saveCurveDialog1.Filter = sUserViewFiles_filter;
                    break;
                case FileOperations.eSaveMode.eAsProductCurve:
                    saveCurveDialog1.Filter = sProductViewFiles_filter;
                    break;
                case FileOperations.eSaveMode.eAsDccFile:
                    saveCurveDialog1.Filter = sDccFiles_filter;
                    break;
            }
            saveCurveDialog1.AddExtension = true;
            saveCurveDialog1.FileName = Path.GetFileName(curveFileName);

            DialogResult answer = saveCurveDialog1.ShowDialog();
            switch (answer)
            {
                case DialogResult.OK:
                    result = 0;
                    break;
                case DialogResult.Cancel:
                    result = 1;
                    break;
                default:
                    result = -1;
                    break;
            }

            mSaveMode = FileOperations.eSaveMode.eNone;
            mSavedCurve = null;

            // After a user-mode Save As the document is told the curve changed; its eModify
            // notification lets mDocument_CurveListChange rewrite the row's file name column.
            if (0 == result && FileOperations.eSaveMode.eAsUserCurve == mode)
            {
                Document.ModifiedCurve(curve);
            }

            return result;
        }

        /// <summary>
        /// Chooses the writer from the extension of mSavedCurve.FileName and writes. For example, a
        /// product-mode save to "x.csv" uses SaveProductCSV_Strategy, and a user-mode save to
        /// "x.csv" uses SaveUserCSV_Strategy. The comparisons are case-sensitive, so ".CSV" matches
        /// no branch and the curve keeps whatever SaveStrategy it already had. Returns -1 when no
        /// save is in progress or a .dcc file is requested in product mode, otherwise the result of
        /// Curve.Save.
        /// </summary>
        private int SetSaveStrategyAndCallSave()
        {
            if (null == mSavedCurve)
            {
                return -1;
            }

            var ext = Path.GetExtension(mSavedCurve.FileName);
            // A .crv name always gets the product CRV writer, whatever the save mode.
            if (ext.Equals(".crv"))
            {
                mSavedCurve.SaveStrategy = new SaveProductCRV_Strategy();
            }

            else if (ext.Equals(".dcc"))
            {
                if (FileOperations.eSaveMode.eAsDccFile == mSaveMode
                    ||FileOperations.eSaveMode.eAsUserCurve == mSaveMode)
                {
                    mSavedCurve.SaveStrategy = new SaveDccFile_Strategy();
                }
                else
                {
                    // Not possible operation
                    return -1;
                }
            }

            else if (ext.Equals(".csv"))
            {
                switch (mSaveMode)
                {
                    case FileOperations.eSaveMode.eAsProductCurve:
                        mSavedCurve.SaveStrategy = new SaveProductCSV_Strategy();
                        break;
                    case FileOperations.eSaveMode.eAsUserCurve:
                    default:
                        mSavedCurve.SaveStrategy = new SaveUserCSV_Strategy();
                        break;
                }
            }

            // A user curve made by hand that has a template triggers a question; answering No
            // removes the template for this write only, and it is put back from tmp after Save
            // returns.
            Template tmp = mSavedCurve.Template;
            if (mSavedCurve.IsUserCurve
                &&null != tmp
                &&Curve.CurveCreationMethod.ByHand == mSavedCurve.CreationMethod)
            {
                DialogResult res = MessageBox.Show(LanguageResources.GetString("SavingTemplateWillPreventEditing"),
                    LanguageResources.GetString("SaveTemplate"),
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (DialogResult.No == res)
                {
                    mSavedCurve.Template = null;
                }
            }
            int result = mSavedCurve.Save();
            mSavedCurve.Template = tmp;
            return result;
        }

        /// <summary>
        /// Shared by the Save and Save As menus before they open: the input-table entries need a
        /// selected curve, and the product entries also need a shadow curve that is interpolated.
        /// </summary>
        private void SaveMenuItem_DropDownOpening(object sender, EventArgs e)
        {
            if (null == Curve)
            {
                menuItem_File_Save_InputTableView.Enabled = false;
                menuItem_File_SaveAs_InputTableView.Enabled = false;
            }
            else
            {
                menuItem_File_Save_InputTableView.Enabled = true;
                menuItem_File_SaveAs_InputTableView.Enabled = true;
            }

            if (null != Curve && null != Curve.ShadowCurve && Curve.ShadowCurve.IsInterpolated)
            {
                menuItem_File_Save_ProductView.Enabled = true;
                menuItem_File_SaveAs_ProductView.Enabled = true;
            }
            else
            {
                menuItem_File_Save_ProductView.Enabled = false;
                menuItem_File_SaveAs_ProductView.Enabled = false;
            }
        }
        #endregion

        /// <summary>
        /// Offers to save first and stops only on a positive result, that is Cancel in the question
        /// or in the save dialog; a result of 0 or -1 carries on to release the curve's lock and
        /// remove it from the document.
        /// </summary>
        private void CloseMenuItem_Click(object sender, EventArgs e)
        {
            int result = SaveCurveIfRequired(Curve);
            if (0 < result)
            {
                return; // 1 ... close canceled
            }

            if (null != Curve)
            {
                Curve.LockRelease();
            }

            CloseCurve();
        }

        private void ExitMenuItem_Click(object sender, EventArgs e)
        {
            // Closing the main application form ends the session; when no MainForm is open nothing
            // happens.
            var mf = GetMainForm();
            if (null != mf)
            {
                mf.Close();
            }
        }

        /// <summary>
        /// Returns the first open form whose type is MainForm, or null.
        /// </summary>
        private Form GetMainForm()
        {
            foreach(var form in Application.OpenForms)
	        {
                if (form is MainForm)
                {
                    return form as Form;
                }
	        }
            return null;
        }

        #region Student Work
        /// <summary>
        /// Removes the selected curve from the document; the document's eRemove notification then
        /// takes the row and its plotted lines away.
        /// </summary>
        private void CloseCurve()
        {
            mDocument.RemoveCurve(Curve);
        }
        #endregion

        private void pageSetupToolStripMenuItem_Click(object sender, EventArgs e)
        {
            zg1.DoPageSetup();
        }

        private void printPreviewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Print preview and print both set a StandardPrintController on the graph's print
            // document before running; page setup leaves it as it is.
            zg1.PrintDocument.PrintController = new System.Drawing.Printing.StandardPrintController();
            zg1.DoPrintPreview();
        }

        private void printToolStripMenuItem_Click(object sender, EventArgs e)
        {
            zg1.PrintDocument.PrintController = new System.Drawing.Printing.StandardPrintController();
            zg1.DoPrint();
        }

        /// <summary>
        /// Any exception while showing the info form is reported as a raw stack trace in a message
        /// box.
        /// </summary>
        private void ShowCurveDetailsButton_Click(object sender, EventArgs e)
        {
            try
            {
                CurveInfoForm_Show();
            }
            catch (Exception ex)
            { System.Windows.Forms.MessageBox.Show(ex.StackTrace); }
        }

        /// <summary>
        /// Opens the formula form with ParentOpensFile false, the same as the View menu entry and
        /// an .xml command-line argument.
        /// </summary>
        private void FormulaEditorButton_Click(object sender, EventArgs e)
        {
            bool ParentOpensFormula = false;
            startCurveFormulaForm(ParentOpensFormula);
        }

        private void SetXLinearButton_Click(object sender, EventArgs e)
        {
            SetXLin();
        }

        private void SetXLogarithmicButton_Click(object sender, EventArgs e)
        {
            SetXLog();
        }

        private void SetYLinearButton_Click(object sender, EventArgs e)
        {
            SetYLin();
        }

        private void SetYLogarithmicButton_Click(object sender, EventArgs e)
        {
            SetYLog();
        }

        /// <summary>
        /// The X axis major grid decides the toggle for both axes, and the menu entry shows a green
        /// flag while the grid is on. GraphCreate calls this once at load, so the state after load
        /// is the opposite of the new pane's default.
        /// </summary>
        private void DrawMajorGridLinesButton_Click(object sender, EventArgs e)
        {
            if (zg1.GraphPane.XAxis.MajorGrid.IsVisible)
            {
                zg1.GraphPane.XAxis.MajorGrid.IsVisible = false;
                zg1.GraphPane.YAxis.MajorGrid.IsVisible = false;
                menuItem_GraphOptions_DrawGridLines_MajorGridLines.Image = null;
            }
            else
            {
                zg1.GraphPane.XAxis.MajorGrid.IsVisible = true;
                zg1.GraphPane.XAxis.MajorGrid.Color = Color.Gray;
                zg1.GraphPane.YAxis.MajorGrid.IsVisible = true;
                zg1.GraphPane.YAxis.MajorGrid.Color = Color.Gray;
                menuItem_GraphOptions_DrawGridLines_MajorGridLines.Image = CCT.Properties.Resources.Flag_greenHS;
            }
            zg1.Invalidate();
        }

        /// <summary>
        /// Same toggle for the minor grid, driven by the X axis minor grid; unlike the major grid,
        /// no colour is set here.
        /// </summary>
        private void DrawMinorGridLinesButton_Click(object sender, EventArgs e)
        {
            if (zg1.GraphPane.XAxis.MinorGrid.IsVisible)
            {
                zg1.GraphPane.XAxis.MinorGrid.IsVisible = false;
                zg1.GraphPane.YAxis.MinorGrid.IsVisible = false;
                menuItem_GraphOptions_DrawGridLines_MinorGridLines.Image = null;
            }
            else
            {
                zg1.GraphPane.XAxis.MinorGrid.IsVisible = true;
                zg1.GraphPane.YAxis.MinorGrid.IsVisible = true;
                menuItem_GraphOptions_DrawGridLines_MinorGridLines.Image = CCT.Properties.Resources.Flag_greenHS;
            }
            zg1.Invalidate();
        }

        /// <summary>
        /// Each scale setter marks its menu entry with an arrow and clears the other entry's arrow,
        /// sets the axis type, then resets zooming with ZoomOutAll and RestoreScale so the new
        /// scale starts unzoomed, and repaints.
        /// </summary>
        private void SetXLin()
        {
            menuItem_GraphOptions_XAxisScale_Linear.Image = CCT.Properties.Resources.RightArrowHS;
            menuItem_GraphOptions_XAxisScale_Logarithmic.Image = null;
            zg1.GraphPane.XAxis.Type = AxisType.Linear;
            zg1.ZoomOutAll(zg1.GraphPane);
            zg1.RestoreScale(zg1.GraphPane);
            zg1.Invalidate();
        }

        /// <summary>
        /// GraphCreate calls this and SetYLog, so both axes start logarithmic after load.
        /// </summary>
        private void SetXLog()
        {
            menuItem_GraphOptions_XAxisScale_Logarithmic.Image = CCT.Properties.Resources.RightArrowHS;
            menuItem_GraphOptions_XAxisScale_Linear.Image = null;
            zg1.GraphPane.XAxis.Type = AxisType.Log;
            zg1.ZoomOutAll(zg1.GraphPane);
            zg1.RestoreScale(zg1.GraphPane);
            zg1.Invalidate();
        }

        private void SetYLin()
        {
            menuItem_GraphOptions_YAxisScale_Linear.Image = CCT.Properties.Resources.RightArrowHS;
            menuItem_GraphOptions_YAxisScale_Logarithmic.Image = null;
            zg1.GraphPane.YAxis.Type = AxisType.Linear;
            zg1.ZoomOutAll(zg1.GraphPane);
            zg1.RestoreScale(zg1.GraphPane);
            zg1.Invalidate();
        }

        private void SetYLog()
        {
            menuItem_GraphOptions_YAxisScale_Logarithmic.Image = CCT.Properties.Resources.RightArrowHS;
            menuItem_GraphOptions_YAxisScale_Linear.Image = null;
            zg1.GraphPane.YAxis.Type = AxisType.Log;
            zg1.ZoomOutAll(zg1.GraphPane);
            zg1.RestoreScale(zg1.GraphPane);
            zg1.Invalidate();
        }

        /// <summary>
        /// Edits the preferred connection: a dialog owned by the first open application form is
        /// filled from the stored parameters, and on OK the parameters for the chosen connection
        /// type are filled from the dialog and stored. A missing preferred set stops with
        /// InternalError; the using block disposes the dialog.
        /// </summary>
        private void configurationToolStripMenuItem_Click(object sender, EventArgs e)
        {
            var connParams = CCTCommunicationsLib.ConnectionManager.GetPreferedConnectionParams();
            if (null == connParams)
            {
                System.Windows.Forms.MessageBox.Show(this, LanguageResources.GetString("InternalError"), LanguageResources.GetString("InternalError"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            using (var cxn = new CCT.Communication.DialogConnections(connParams, 0, false))
            {
                DialogResult res = cxn.ShowDialog(Application.OpenForms[0]);
                if (DialogResult.OK == res)
                {
                    var connPar = CCTCommunicationsLib.ConnectionManager.GetConnectionParameters(cxn.ConnectionType);
                    cxn.GetConnectionFromMembers(connPar);
                    CCTCommunicationsLib.ConnectionManager.StoreConnection(connPar);
                }
            }
        }

        private void SendCurveToolStripMenuItem_Click(object sender, EventArgs e)
        {
            OpenSendCurveForm();
        }

        /// <summary>
        /// The position of the clicked entry in its owning drop-down is the subdomain number, so
        /// "Curve 1" gives 0 and "Curve 3" gives 2; adding entries in front of them in the designer
        /// would shift every number.
        /// </summary>
        private void UploadCurveToolStripMenuItem_Click(object sender, EventArgs e)
        {
            var menuItem = sender as ToolStripMenuItem;
            if (null == menuItem)
            {
                return;
            }
            var owner = menuItem.Owner;
            if (null == owner)
            {
                return;
            }
            for (int n = 0; n < owner.Items.Count; n++)
            {
                if (owner.Items[n] == menuItem)
                {
                    UploadCurveForSubdomain(n);
                    break;
                }
            }            
        }

        /// <summary>
        /// Switches the language from the entry's Tag, stores it in the application settings as the
        /// preferred language, moves the check mark and runs the ChangeLanguage command, which
        /// reaches OnChangeLanguage through the CommandManager registration. Any exception, such as
        /// an entry without a Tag, is swallowed.
        /// </summary>
        private void changeLanguageItemClick(object sender, EventArgs e)
        {
            if (!(sender is ToolStripMenuItem))
            {
                return;
            }
            try
            {
                LanguageResources.Language = (sender as ToolStripMenuItem).Tag.ToString();
                CCT.Properties.Settings.Default.AppLanguagePrefered = LanguageResources.Language;
                foreach (ToolStripMenuItem item in menuItem_Language.DropDownItems)
                {
                    item.Checked = LanguageResources.Language.Equals(item.Tag.ToString());
                }
                CommandManager.Commands["ChangeLanguage"].Execute();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Process.Start opens the HTML file with its default handler; a missing file or a failed
        /// start shows a warning.
        /// </summary>
        private void HelpContentMenuItem_Click(object sender, EventArgs e)
        {
            string helpFileFullPath = GetHelpFilePath();

            try
            {
                System.Diagnostics.Process.Start(helpFileFullPath);
            }
            catch (Exception)
            {
                MessageBox.Show(LanguageResources.GetString("HelpFilesAreNotAccessible"), LanguageResources.GetString("Warning"),
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Looks for Help\&lt;language&gt;\HelpIndex.html beside the executable, so an executable
        /// in "C:\App" with language "de" gives "C:\App\Help\de\HelpIndex.html"; if that file is
        /// missing it falls back to "C:\App\Help\HelpIndex.html" without checking it exists, and an
        /// exception while building the path yields the relative "Help\HelpIndex.html".
        /// </summary>
        private string GetHelpFilePath()
        {
            string result = string.Empty;
            try
            {
                string startDir = Path.GetDirectoryName(Application.ExecutablePath);
                result = Path.Combine(startDir, "Help");
                result = Path.Combine(result, LanguageResources.Language);
                result = Path.Combine(result, "HelpIndex.html");
                if (!File.Exists(result))
                {
                    result = Path.Combine(startDir, "Help\\HelpIndex.html");
                }
            }
            catch (Exception)
            {
                result = "Help\\HelpIndex.html";
            }
            return result;
        }

        private void AboutMenuItem_Click(object sender, EventArgs e)
        {
            var MA_dlg = new AboutDialog();
            MA_dlg.ShowDialog();
            MA_dlg.Dispose();
        }
        #endregion

        /// <summary>
        /// Forwards to CloseMenuItem_Click, which ignores its sender.
        /// </summary>
        private void ContextMenuClose_Click(object sender, EventArgs e)
        {
            CloseMenuItem_Click(menuItem_Device_SendCurve, e);
        }

        /// <summary>
        /// Adds an empty curve marked as created by hand, then raises a header update through the
        /// info form, creating that form if needed.
        /// </summary>
        private void ContextMenu_NewCurve_Click(object sender, EventArgs e)
        {
            Curve dataPoint = mDocument.NewCurve();
            dataPoint.CreationMethod = Curve.CurveCreationMethod.ByHand;
            mDocument.AddCurve(dataPoint);
            CurveInfoForm.RaiseDataChanged(dataPoint, eDataModificationMode.eUpdateHeader);
        }

        /// <summary>
        /// Places the graph 10 pixels in from the form's client area; a 538 by 463 client area
        /// gives a 518 by 443 graph at (10, 10).
        /// </summary>
        private void GraphSetSize()
        {
            zg1.Location = new Point(10, 10);
            // Leave a small margin around the outside of the control
            zg1.Size = new Size(base.ClientRectangle.Width - 20, base.ClientRectangle.Height - 20);
        }

        /// <summary>
        /// Replaces the designer's pane with a new one and sets titles, grid dashes, logarithmic
        /// axes and grid visibility; called from OnLoad, so everything configured earlier on the
        /// old pane is lost.
        /// </summary>
        private void GraphCreate()
        {
            zg1.GraphPane = new GraphPane();

            GraphPane myPane = zg1.GraphPane;
            // Puts the Y axis at X = 0 and keeps its title at the pane edge instead of at that
            // crossing.
            myPane.YAxis.Cross = 0.0;
            myPane.YAxis.Title.IsTitleAtCross = false;

            myPane.Title.Text = LanguageResources.GetString("CurvePlot");
            myPane.XAxis.Title.Text = LanguageResources.GetString("GridViewPointsQColumn");
            myPane.YAxis.Title.Text = LanguageResources.GetString("GridViewPointsTColumn");

            zg1.GraphPane.XAxis.MajorGrid.DashOn = 10;
            zg1.GraphPane.YAxis.MajorGrid.DashOn = 10;
            zg1.GraphPane.XAxis.MinorGrid.DashOff = 5;
            zg1.GraphPane.YAxis.MinorGrid.DashOff = 5;

            // The handlers ignore their arguments, so null is passed for the event args.
            SetXLogarithmicButton_Click(this, null);
            SetYLogarithmicButton_Click(this, null);

            // Each call flips the grid state, so one call per grid sets the starting state.
            DrawMajorGridLinesButton_Click(this, null);
            DrawMinorGridLinesButton_Click(this, null);
            // Recalculates the axis scales for the new pane before it is first drawn.
            zg1.AxisChange();
            GraphSetSize();
        }


        /// <summary>
        /// Adds curve to zg1 GraphPanel unless it is already there.
        /// </summary>
        /// <param name="Cv"></param>
        private void AddCurveToZgGraphPanel(Curve Cv)
        {
            if (null == Cv)
            {
                return;
            }

            // just for checking
            foreach (LineItem item in zg1.GraphPane.CurveList)
            {
                // The duplicate check compares references: a LineItem belongs to a Curve when its
                // Tag is that same object.
                if (item.Tag == Cv)
                {
                    // there IS such a curve
                    return;
                }
            }

            // Each point's Tag travels into the PointPair, where zg1_PointValueEvent shows it as
            // the point's index; points keep their order, so a ZedGraph point index equals the
            // index in Cv.Points.
            var myList = new PointPairList();
            foreach (CurvePoint p in Cv.Points)
            {
                myList.Add(p.X, p.Y, p.Tag);
            }

            // Curves with ShowPoints draw their own symbol; the others draw the line alone.
            SymbolType symbol = SymbolType.Default;
            if (Cv.ShowPoints)
            {
                symbol = Cv.PointSymbol;
            }
            else
            {
                symbol = SymbolType.None;
            }

            LineItem myCurve = null;
            // The curve's name becomes the legend label, and the Tag set next is what removal,
            // recolouring and double-click lookup use to find the curve.
            myCurve = zg1.GraphPane.AddCurve(Cv.Name, myList, Cv.Color, symbol);
            myCurve.Tag = Cv;
        }

        /// <summary>
        /// Removes given curve from zg1 GraphPanel.
        /// </summary>
        /// <param name="Cv"></param>
        private void RemoveCurveFromZgGraphPanel(Curve Cv)
        {
            // Removes only the first LineItem tagged with the curve.
            if (null == Cv)
            {
                return;
            }

            foreach (LineItem item in zg1.GraphPane.CurveList)
            {
                if (item.Tag == Cv)
                {
                    zg1.GraphPane.CurveList.Remove(item);
                    // Leaving the loop right after removing is required, since continuing to
                    // enumerate a list that was just changed throws.
                    break;
                }
            }
        }

        /// <summary>
        /// By default, behavior may be inefficient.
        /// </summary>
        /// <param name="Cv"></param>
        private void DrawCurve(Curve Cv)
        {
            if (null == Cv)
            {
                return;
            }

            // DrawCurve is called only for checked rows, so a shadow is added only while its
            // base's row is checked; each curve's own ShowView decides whether it appears.
            if (Cv.ShowView)
            {
                AddCurveToZgGraphPanel(Cv);
            }

            // shadow curve runs parallel to its base just when base is drawn
            DrawCurve(Cv.ShadowCurve);
        }

        /// <summary>
        /// By default, behavior may be inefficient.
        /// </summary>
        /// <param name="Cv"></param>
        private void EraseCurve(Curve Cv)
        {
            // Removes the curve and every curve down its shadow chain, whatever their ShowView
            // values.
            if (null == Cv)
            {
                return;
            }

            RemoveCurveFromZgGraphPanel(Cv);

            // shadow curve runs parallel to its base just when base is drawn
            EraseCurve(Cv.ShadowCurve);
        }

        /// <summary>
        /// Enables or disables together the three File entries that need a selected curve.
        /// </summary>
        private void SetButtons(bool b)
        {
            menuItem_File_Save.Enabled = b;
            menuItem_File_SaveAs.Enabled = b;
            menuItem_File_CloseCurve.Enabled = b;
        }

        /// <summary>
        /// Returns the name with an asterisk while the curve is modified, so "Curve1" shows as
        /// "Curve1*", and an empty string for null.
        /// </summary>
        private string GetCurveNameTextByModify(Curve Cv)
        {
            if (null == Cv)
            {
                return string.Empty;
            }

            string name = Cv.Name;
            if (Cv.Modified)
            {
                name += "*";
            }
            return name;
        }

        #region Student Work

        private void mDocument_CurveListChange(object sender, CurvesListChangedEventArgs e)
        {
            #region code stays as is
            // Every case ends with break and falls through to EndUpdate below, so a new case must
            // not return early or the list stays frozen.
            Curveslist.BeginUpdate();

            Curve item = e.ChangedCurve;
            switch (e.ChangedMode)
            {
                // A new row gets name, file name and a one-line description, with the Curve in
                // Tag.
                case eChangeMode.eAdd:
                    {
                        string[] data = { GetCurveNameTextByModify(item), item.FileName, RemoveNewLineChars(item.Description) };
                        var clvi = new ListViewItem(data);
                        clvi.Tag = item;
                        Curveslist.Items.Add(clvi);
                        Curveslist.SelectedIndices.Clear();
                        // The list sorts ascending, so the new row's position is read from
                        // clvi.Index after Add; selecting it raises SelectedIndexChanged, which
                        // makes it the current curve.
                        Curveslist.SelectedIndices.Add(clvi.Index);
                        // Checking the row raises ItemChecked, which plots the curve and its
                        // shadow.
                        clvi.Checked = true;
                    }
                    break;
                case eChangeMode.eRemove:
                    {
                        // Keeps the selected position, unchecks the matching row so ItemChecked
                        // erases its plotted lines before the row goes, then selects the same
                        // position or the new last row: removing the last of three rows at index 2
                        // leaves two rows and selects index 1.
                        int curIndex = Curveslist.SelectedIndices[0];
                        foreach (ListViewItem lvi in Curveslist.Items)
                        {
                            if (item == (lvi.Tag as Curve))
                            {
                                if (lvi.Checked)
                                {
                                    lvi.Checked = false;
                                }
                                lvi.Remove();
                            }
                        }
                        int count = Curveslist.Items.Count;
                        if (curIndex >= count)
                        {
                            curIndex = count - 1;
                        }
                        if (curIndex >= 0)
                        {
                            Curveslist.SelectedIndices.Add(curIndex);
                        }
                    }
                    break;
                // Rewrites all three columns of the matching rows; a checked row is unchecked and
                // checked again so its plotted lines are rebuilt from the changed curve.
                case eChangeMode.eModify:
                    {
                        foreach (ListViewItem lvi in Curveslist.Items)
                        {
                            if (item == (lvi.Tag as Curve))
                            {
                                lvi.SubItems[0].Text = GetCurveNameTextByModify(item);
                                lvi.SubItems[1].Text = item.FileName;
                                lvi.SubItems[2].Text = RemoveNewLineChars(item.Description);
                                if (lvi.Checked)
                                {
                                    lvi.Checked = false;
                                    lvi.Checked = true;
                                }
                            }
                        }
                    }
                    break;
                // Changes only the symbol of the first LineItem tagged with the curve; its line
                // and points stay as they are.
                case eChangeMode.eShowPoints:
                    {
                        foreach (LineItem cv in zg1.GraphPane.CurveList)
                        {
                            if ((cv.Tag as Curve) == item)
                            {
                                if (item.ShowPoints)
                                {
                                    cv.Symbol.Type = item.PointSymbol;
                                }
                                else
                                {
                                    cv.Symbol.Type = SymbolType.None;
                                }
                                break;
                            }
                        }
                        zg1.Invalidate();
                    }
                    break;
                // The changed curve may be a row's own curve or the shadow of a row's curve. It is
                // erased with its shadow chain and drawn again only when that row is checked, so
                // DrawCurve then applies the new ShowView value.
                case eChangeMode.eShowView:
                    {
                        foreach (ListViewItem lvi in Curveslist.Items)
                        {
                            Curve tmpItem = null;
                            if ((tmpItem = (lvi.Tag as Curve)) == item
                                || (tmpItem = ((lvi.Tag as Curve).ShadowCurve)) == item)
                            {
                                EraseCurve(item);
                                if (lvi.Checked)
                                {
                                    DrawCurve(item);
                                }
                                zg1.Invalidate();
                                break;
                            }
                        }
                    }
                    break;
                // Updates the colour of the first LineItem tagged with the curve without
                // rebuilding its points.
                case eChangeMode.eCurveColorChanged:
                    {
                        foreach (LineItem cv in zg1.GraphPane.CurveList)
                        {
                            if ((cv.Tag as Curve) == item)
                            {
                                cv.Color = item.Color;
                                break;
                            }
                        }
                        zg1.Invalidate();
                    }
                    break;
            }
            // Columns are resized to their headers only when there are rows.
            if (Curveslist.Items.Count > 0)
            {
                Curveslist.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
            }
            Curveslist.EndUpdate();
            #endregion
        }

        /// <summary>
        /// Replaces each CR LF pair with one space so a multi-line description fits a list cell:
        /// "a\r\nb" becomes "a b". A lone CR or LF is left unchanged.
        /// </summary>
        private static string RemoveNewLineChars(string text)
        {
            char CR = Convert.ToChar(13);
            char LF = Convert.ToChar(10);
            string myReplaceChar = CR.ToString() + LF.ToString();
            char newChar = ' ';	// --> spce
            // --> " "
            return text.Replace(myReplaceChar, newChar.ToString());
        }

        #endregion

        #region Curves list Events
        /// <summary>
        /// The list allows one selected row, so item 0 is the selection. Selecting makes its curve
        /// both the document's CurrentSelection and this form's Curve, swaps the context menu to
        /// Show Details and Close, and replays the row's check state through Curveslist_ItemChecked
        /// so the graph and the info form's buttons match it.
        /// </summary>
        private void Curveslist_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (Curveslist.SelectedItems.Count > 0)
            {
                Document.CurrentSelection = (Curveslist.SelectedItems[0].Tag as Curve);
                Curve = Document.CurrentSelection;
                mContextMenu_ShowDetails.Visible = true;
                mContextMenu_Close.Visible = true;
                mContextMenu_NewCurve.Visible = false;
                toolStripSeparator2.Visible = true;
                Curveslist_ItemChecked(sender, new ItemCheckedEventArgs(Curveslist.SelectedItems[0]));
            }
            else
            {
                Document.CurrentSelection = null;
                Curve = null;
                mContextMenu_Close.Visible = false;
                mContextMenu_ShowDetails.Visible = false;
                mContextMenu_NewCurve.Visible = true;
                toolStripSeparator2.Visible = false;
            }
        }

        /// <summary>
        /// A checked row plots its curve and shadow chain and enables the info form's view buttons;
        /// an unchecked row erases them and disables those buttons. The axes are then recalculated
        /// and the zoom reset, so the scales fit whatever remains plotted. Reading CurveInfoForm
        /// here creates the info form if needed.
        /// </summary>
        private void Curveslist_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            ListViewItem item = e.Item;
            var cv = item.Tag as Curve;
            if (item.Checked)
            {
                DrawCurve(cv);  // this procedure should decide this curve should be drawn and if its shadow curve should be drawn as well
                CurveInfoForm.EnableShowViewButtons();
            }
            else
            {
                EraseCurve(cv); // this procedure should decide this curve should be erased and if its shadow curve should be erased as well
                if (null != cv.ShadowCurve)
                {
                    EraseCurve(cv.ShadowCurve);
                }
                CurveInfoForm.DisableShowViewButtons();
            }
            zg1.AxisChange();
            zg1.ZoomOutAll(zg1.GraphPane);
            zg1.Invalidate();
        }

        /// <summary>
        /// A check change made while a mouse button is down over the selected row and more than 18
        /// pixels from the list's left edge is reverted. Only clicks near the checkbox toggle
        /// plotting; other clicks refresh the info form and the row instead. Changes made by code (a
        /// menu item released over the row, the row's refresh) pass.
        /// </summary>
        private void Curveslist_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // The mouse position in list coordinates tells whether the change came from a click on
            // the row and how far from the checkbox column it landed.
            Point mousePosition = Curveslist.PointToClient(Control.MousePosition);
            if (Curveslist.SelectedItems.Count > 0)
            {
                if (Curveslist.SelectedItems[0].GetBounds(ItemBoundsPortion.Entire).Contains(mousePosition)
                    && 18 < mousePosition.X && MouseButtons.None != Control.MouseButtons && !mRefreshingCheckedRow)
                {
                    // Putting CurrentValue back into NewValue cancels the change on the standard
                    // list.
                    e.NewValue = e.CurrentValue;
                    // The flag lets the check toggling that follows, from RaiseDataChanged through
                    // pCurveInfoForm_DataChanged, pass this handler instead of being reverted.
                    mRefreshingCheckedRow = true;
                    CurveInfoForm.updateVisibilityAndStateViewCheckboxes();
                    CurveInfoForm.RaiseDataChanged(Curve, eDataModificationMode.eUpdateHeader);
                    mRefreshingCheckedRow = false;
                    // Mono's list sets the new check after this event whatever NewValue says, so the
                    // old one is put back once it has.
                    ListViewItem row = Curveslist.SelectedItems[0];
                    bool check = CheckState.Checked == e.CurrentValue;
                    // BeginInvoke runs the restore from the message loop after the list has
                    // finished applying its change; for a checked row clicked at X = 100 with a
                    // button held, the row ends up checked again.
                    BeginInvoke((Action)(() => { mRefreshingCheckedRow = true; row.Checked = check; mRefreshingCheckedRow = false; }));
                }
            }
        }
        #endregion Curves list Events

        /// <summary>
        /// Shows the info form in the same DockPanel as this window, lets its pane scroll and
        /// brings it to the front.
        /// </summary>
        private void CurveInfoForm_Show()
        {
            CurveInfoForm.Show(DockPanel);
            CurveInfoForm.Pane.AutoScroll = true;
            CurveInfoForm.Activate();
        }

        private void zg1_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            CurveItem curve = null;
            int Index = -1;
            bool found = false;

            // Call the FindNearestPoint method to get the curve and point information
            PointF mousePoint = new PointF(e.X, e.Y);
            // FindNearestPoint returns the nearest plotted curve and the index of its point; the
            // index matches the position in Cv.Points because AddCurveToZgGraphPanel kept the
            // order.
            found = zg1.GraphPane.FindNearestPoint(mousePoint, zg1.GraphPane.CurveList, out curve, out Index);

            if (found)
            {
                // first the currently visible curves are highlighted in the grid view with a blue background color
                Curve item = curve.Tag as Curve;                                
                Curve itemFromGrid;
                foreach (ListViewItem lvi in Curveslist.Items)
                {                   
                    itemFromGrid = lvi.Tag as Curve;
                    if (item != null)
                    {
                        // A hit on a shadow curve selects the row of its ShadowParent, since
                        // shadows have no rows of their own.
                        if (itemFromGrid == item || itemFromGrid == (item.ShadowParent))
                        {
                            if (! lvi.Selected)
                            {
                                lvi.Selected = true;
                            }                         
                        }
                    }
                }
   
                // then the editor is started and switcher to the correct curve
                RaiseCurvePointDoubleClicked(item, Index);
            }
        }

        /// <summary>
        /// Number of decimals for the point tooltip; 1.23456789 shows as 1.234568.
        /// </summary>
        public int PointsToolTipPrecision {
            get {
                return mPointsToolTipPrecision;
            }
        }
        private int mPointsToolTipPrecision = 6;

        /// <summary>
        /// Builds the tooltip text for a point: when the point carries a Tag of 3, X 0.5 and Y
        /// 12.3456789 give "Index [3]: (Q; T) = (0.5; 12.345679)", with the word Index localised
        /// and the decimal separator taken from the current culture.
        /// </summary>
        private string zg1_PointValueEvent(ZedGraphControl sender, GraphPane pane, CurveItem curve, int iPt)
        {
            // Get the PointPair that is under the mouse
            PointPair pt = curve[iPt];

            string tmpStr = string.Empty;
            if (pt.Tag != null)
            {
                tmpStr = string.Format("{0} [{1}]: ", LanguageResources.GetString("Index"), pt.Tag);
            }
            tmpStr += string.Format("(Q; T) = ({0}; {1})", Math.Round(pt.X, PointsToolTipPrecision).ToString(), Math.Round(pt.Y, PointsToolTipPrecision).ToString());

            return tmpStr;
        }

        /// <summary>
        /// The pane is built before base.OnLoad, so Load subscribers already see the configured
        /// graph.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            GraphCreate();
            base.OnLoad(e);
        }

        protected override void OnResize(EventArgs e)
        {
            GraphSetSize();
            base.OnResize(e);
        }

        /// <summary>
        /// Closing is cancelled when any curve's save question ends in Cancel; otherwise an info
        /// form that was created is hidden. Reading CurveInfoForm is safe here only because
        /// pCurveInfoForm was checked first.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {
            int result = SaveAllUserCurvesIfRequired();

            if (0 < result)
            {
                e.Cancel = true;
            }
            else if (null != pCurveInfoForm)
            {
                CurveInfoForm.Hide();
            }
            base.OnClosing(e);
        }

        /// <summary>
        /// Asks about every non-null curve of the document in list order and returns the first
        /// positive result at once, so with three curves and Cancel on the second, the third is
        /// never asked about. Returns 0 when no answer cancelled, and -1 when there is no document
        /// or no list.
        /// </summary>
        private int SaveAllUserCurvesIfRequired()
        {
            int result = -1;

            if (null == Document)
            {
                return result;
            }

            var lst = Document.CurvesList;
            if (null == lst)
            {
                return result;
            }

            foreach (var c in lst)
            {
                if (null == c)
                {
                    continue;
                }
                result = SaveCurveIfRequired(c);
                if (0 < result)
                {
                    return result;
                }
            }

            return 0;
        }

        /// <summary>
        /// Checks in order: a curve is selected, it has no NaN value, not all of its points are
        /// zero, and it has a template; the first failing check shows its message and stops. The
        /// send form then runs modally and is disposed.
        /// </summary>
        private void OpenSendCurveForm()
        {
            if (null == Curve)
            {
                ShowMessageBoxAsInfo(this, LanguageResources.GetString("SelectCurveFirst"));
                return;
            }
            if (Curve.ContainsNaNValue)
            {
                ShowMessageBoxAsWarning(this, LanguageResources.GetString("CurveContainsNaNValueCannotBeSend"));
                return;
            }
            if (Curve.ContainsAllZeroValues)
            {
                ShowMessageBoxAsWarning(this, LanguageResources.GetString("AllOfTheCurvePointsEqualsToZero"));
                return;
            }
            if (null == Curve.Template)
            {
                ShowMessageBoxAsInfo(this, LanguageResources.GetString("TemplateIsNotSelected"));
                return;
            }
            var frm = new CCT.Communication.SendCurveForm(this, Curve);
            frm.ShowDialog();
            frm.Dispose();
            frm = null;
        }

        /// <summary>
        /// Runs the extraction and reports its outcome through ShowEndMessage.
        /// </summary>
        private void UploadCurveForSubdomain(int subdomain)
        {
            var result = UploadCurveFromRelayByPresenter(subdomain);
            ShowEndMessage(result);
        }

        /// <summary>
        /// The values form severity bands read by IsError and IsWarning: 1000 (0x3E8) and above are
        /// errors, 100 to 999 warnings, and lower values plain information. Canceled is 101 (0x65)
        /// and so falls in the warning band.
        /// </summary>
        public enum eCommunicationResults
        {
            NotSet = 0,
            Ok = 0x01,
            Warnings = 0x64,
            Canceled = 0x65,
            Errors = 0x3E8,
            OpenConnection = 0x3E9,
            ReceiveBlockFrom = 0x3EA,
            AddingCurve = 0x3EB,
            SavingCurve = 0x3EC,
            NoDeviceConnection = 0x3ED,
            RelayBlocked = 0x3EE
        };

        /// <summary>
        /// Extracts one curve from the device. A path is chosen first with a dialog that only
        /// collects a name, the presenter then opens the connection, receives the data block and
        /// reads a name cell, and closes the connection. The file at the chosen path is loaded as a
        /// new curve, renamed, and its shadow is saved there as a product curve. Each stage that
        /// fails returns its own eCommunicationResults value.
        /// </summary>
        private eCommunicationResults UploadCurveFromRelayByPresenter(int subdomain)
        {
            var result = eCommunicationResults.Ok;

            int opResult = 0;
            
            var curveFromRelay = mDocument.NewCurve();
            curveFromRelay.NameLow = LanguageResources.GetString("NewCurve");
            curveFromRelay.SubDomain = subdomain;
            curveFromRelay.CreationMethod = Curve.CurveCreationMethod.ByExtraction;

            // A negative result from the path dialog becomes Errors and a positive one, the user
            // cancelling, becomes Canceled, which shows no message.
            opResult = SetCurveFileNameAndDirToSave(curveFromRelay);
            if (0 != opResult)
            {
                if (0 > opResult)
                {
                    return eCommunicationResults.Errors;
                }
                return eCommunicationResults.Canceled;
            }

            var presenter = CommunicationPresenter.Instance(this);
            // addressing is set by presenter weherein conn. address, user name and password is taken over
            presenter.Curve = curveFromRelay;
            presenter.CommSettings = CCTCommunicationsLib.ConnectionManager.GetPreferedConnectionParams();

#region comm presenter operations can be presented in a list ...
            // Each mapped open-connection status returns at once; any status other than those
            // listed becomes OpenConnection.
            presenter.Execute(Communication.ExecuteCommandTag.OpenConnection);
            switch (presenter.TransferResult)
            {
                case Communication.OperationResultTag.OperationCanceled:
                    return eCommunicationResults.Canceled;
                case Communication.OperationResultTag.NoDeviceConnection:
                    return eCommunicationResults.NoDeviceConnection;
                case Communication.OperationResultTag.RelayBlocked:
                    return eCommunicationResults.RelayBlocked;
                case Communication.OperationResultTag.Ok:
                    break;
                default:
                    return eCommunicationResults.OpenConnection;
            }

            opResult = 0;
            presenter.Execute(Communication.ExecuteCommandTag.ReceiveBlockFrom);
            // Any TransferResult other than zero counts as a failed receive; the error return is
            // held back in opResult so the connection below is still closed.
            if (0 != presenter.TransferResult)
            {
                result = eCommunicationResults.ReceiveBlockFrom;
                opResult = -1;
            }

            // The name cell is read even after a failed block receive, and the connection is
            // closed and the presenter disposed before any error return.
            presenter.CellAddress = Communication.UpcCommunication.REFERENCE_ADDRESS;
            presenter.Execute(Communication.ExecuteCommandTag.ReceiveCellFrom);
            string newName = presenter.ReceivedCellValue;

            presenter.Execute(Communication.ExecuteCommandTag.CloseConnection);
            if (0 != presenter.TransferResult)
            {
                ShowMessageBoxAsError(this, LanguageResources.GetString("ErrorDuringConnectionClosing"));
            }
            presenter.Dispose();
            presenter = null;
#endregion

            if (0 != opResult)
            {
                return eCommunicationResults.Errors;
            }

            // Curve below refers to the selected curve; the eAdd branch of
            // mDocument_CurveListChange selects a newly listed row, which makes the added curve
            // the selection when the document reports the addition.
            Curve newCurve = AddNewCurveFromFileToDocument(curveFromRelay.FilePath);
            if (null == newCurve)
            {
                return eCommunicationResults.AddingCurve;
            }
            Curve.NameLow = newName;
            Curve.Description = LanguageResources.GetString("ExtractedFromRelay");
            Curve.CreationMethod = Curve.CurveCreationMethod.ByExtraction;
            mDocument.ModifiedCurve(Curve);

            // The shadow is pointed at the path chosen at the start so ProductCurve_Save writes it
            // there directly, with the writer chosen by that file's extension; its path is then
            // reset to the main curve's path.
            Curve.ShadowCurve.FileDir = curveFromRelay.FileDir;
            Curve.ShadowCurve.FileName = curveFromRelay.FileName;

            if (0 != SaveCurve(SaveOperationEnum.ProductCurve_Save))
            {
                result = eCommunicationResults.SavingCurve;
            }

            Curve.ShadowCurve.FileDir = Curve.FileDir;
            Curve.ShadowCurve.FileName = Curve.FileName;

            return result;
        }

        /// <summary>
        /// Product mode is fixed, so the product filter is the one used. Returns 0 with the curve's
        /// FileName and FileDir set from the chosen path, 1 for Cancel, -1 for any other dialog
        /// result and -2 when the chosen path cannot be split.
        /// </summary>
        private int SetCurveFileNameAndDirToSave(Curve curve)
        {
            const FileOperations.eSaveMode mode = FileOperations.eSaveMode.eAsProductCurve;

            int result = 0;
            
            string curveFileName = curve.FilePath;
            if (string.IsNullOrEmpty(curveFileName))
            {
                curveFileName = curve.Name;
            }

            if (FileOperations.eSaveMode.eAsUserCurve == mode)
            {
                saveCurveDialogOnlyFileName.Filter = sUserViewFiles_filter;
            }
            else
            {
                saveCurveDialogOnlyFileName.Filter = sProductViewFiles_filter;
            }
            saveCurveDialogOnlyFileName.AddExtension = true;
            saveCurveDialogOnlyFileName.FileName = Path.GetFileName(curveFileName);

            DialogResult answer = saveCurveDialogOnlyFileName.ShowDialog(this);
            switch (answer)
            {
                case DialogResult.OK:
                    result = 0;
                    try
                    {
                        curve.FileName = Path.GetFileName(saveCurveDialogOnlyFileName.FileName);
                        curve.FileDir = Path.GetDirectoryName(saveCurveDialogOnlyFileName.FileName);
                    }
                    catch (Exception)
                    {
                        result = -2;
                    }
                    break;
                case DialogResult.Cancel:
                    result = 1;
                    break;
                default:
                    result = -1;
                    break;
            }

            return result;
        }

        /// <summary>
        /// Maps a result to a resource key and shows it with the severity of its band: RelayBlocked
        /// (1006) shows EntryOfPasswordsIsBlocked as an error, OpenConnection (1001) shows
        /// OperationFailed as an error, Ok (1) shows OperationSuccess as information. Canceled and
        /// SavingCurve show nothing, the latter because SaveCurve reports its own failures.
        /// </summary>
        private void ShowEndMessage(eCommunicationResults result)
        {
            string message = string.Empty;
            switch (result)
            {
                case eCommunicationResults.Ok:
                    message = "OperationSuccess";
                    break;
                case eCommunicationResults.NoDeviceConnection:
                    message = "ThereIsNoConnectionWithDevice";
                    break;
                case eCommunicationResults.Canceled:
                    message = string.Empty;
                    break;
                case eCommunicationResults.SavingCurve:
                    message = string.Empty;
                    break;
                case eCommunicationResults.RelayBlocked:
                    message = "EntryOfPasswordsIsBlocked";
                    break;
                default:
                    message = "OperationFailed";
                    break;
            }

            if(string.IsNullOrEmpty(message))
            {
                return;
            }
            if (IsError(result))
            {
                ShowMessageBoxAsError(this, LanguageResources.GetString(message));
            }
            else if (IsWarning(result))
            {
                ShowMessageBoxAsWarning(this, LanguageResources.GetString(message));
            }
            else
            {
                ShowMessageBoxAsInfo(this, LanguageResources.GetString(message));
            }
        }

        /// <summary>
        /// True for values from 100 (Warnings) up to 999, below the error band.
        /// </summary>
        private bool IsWarning(eCommunicationResults result)
        {
            return (!IsError(result)) && (result >= eCommunicationResults.Warnings);
        }

        /// <summary>
        /// True for values from 1000 (Errors) upward.
        /// </summary>
        private bool IsError(eCommunicationResults result)
        {
            return result >= eCommunicationResults.Errors;
        }

        /// <summary>
        /// The message box helpers share one pattern: owner-modal, OK only, with a caption in the
        /// current language for their severity.
        /// </summary>
        public static DialogResult ShowMessageBoxAsError(IWin32Window owner, string p)
        {
            return MessageBox.Show(owner, p, LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public static DialogResult ShowMessageBoxAsInfo(IWin32Window owner, string p)
        {
            return MessageBox.Show(owner, p, LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        public static DialogResult ShowMessageBoxAsWarning(IWin32Window owner, string p)
        {
            return MessageBox.Show(owner, p, LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        #region Language handling

        /// <summary>
        /// Rewrites every visible text from the given resource manager. The Y axis scale entries
        /// copy the texts just set on the X axis entries, and the four extraction entries combine
        /// one "Curve" string with the numbers 1 to 4.
        /// </summary>
        public void ChangeLanguage(System.Resources.ResourceManager rm)
        {
            columnName.Text = rm.GetString("CurveName");
            columnFileName.Text = rm.GetString("FileName");
            columnDescription.Text = rm.GetString("CurveDescription");

            mContextMenu_NewCurve.Text = rm.GetString("NewCurve");
            mContextMenu_ShowDetails.Text = rm.GetString("ShowCurveDetails");
            mContextMenu_Close.Text = rm.GetString("Close");

            //context menu of left topmost "Open" button
            mContextMenu_Formula.Text = rm.GetString("Formula");
            mContextMenu_Open.Text = rm.GetString("Open");
            mContextMenu_InputTable.Text = rm.GetString("&InputTable");

            // file
            menuItem_File.Text = rm.GetString("&File");

            menuItem_File_New.Text = rm.GetString("&New");
            menuItem_File_New_Formula.Text = rm.GetString("Formula");
            menuItem_File_New_InputTable.Text = rm.GetString("&InputTable");

            menuItem_File_CloseCurve.Text = rm.GetString("CloseCurve");            

            menuItem_File_Save.Text = rm.GetString("Save");
            menuItem_File_Save_InputTableView.Text = rm.GetString("&InputTableView");
            menuItem_File_Save_ProductView.Text = rm.GetString("&ProductView");

            menuItem_File_SaveAs.Text = rm.GetString("&FormulaSaveAs");
            menuItem_File_SaveAs_InputTableView.Text = rm.GetString("&InputTableView");
            menuItem_File_SaveAs_ProductView.Text = rm.GetString("&ProductView");
            menuItem_File_SaveAs_DccFile.Text = rm.GetString("DccFile");

            menuItem_File_PageSetup.Text = rm.GetString("&PageSetup");
            menuItem_File_PrintPreview.Text = rm.GetString("&PrintPreview");
            menuItem_File_Print.Text = rm.GetString("&Print");
            
            menuItem_File_Exit.Text = rm.GetString("Exit");
            
            // view
            menuItem_View.Text = rm.GetString("&View");
            
            menuItem_View_ShowCurveDetails.Text = rm.GetString("&ShowCurveDetail");
            
            menuItem_View_ShowFormulaEditor.Text = rm.GetString("&ShowFormulaEditor");
            
            // graph options

            menuItem_GraphOptions.Text = rm.GetString("GenerateOptions");
            
            menuItem_GraphOptions_XAxisScale.Text = rm.GetString("XAxis");
            menuItem_GraphOptions_XAxisScale_Linear.Text = rm.GetString("&Linear");
            menuItem_GraphOptions_XAxisScale_Logarithmic.Text = rm.GetString("&Logarithmic");
            
            menuItem_GraphOptions_YAxisScale.Text = rm.GetString("YAxis");
            menuItem_GraphOptions_YAxisScale_Linear.Text = menuItem_GraphOptions_XAxisScale_Linear.Text;
            menuItem_GraphOptions_YAxisScale_Logarithmic.Text = menuItem_GraphOptions_XAxisScale_Logarithmic.Text;
            
            menuItem_GraphOptions_DrawGridLines.Text = rm.GetString("&GridLines");
            menuItem_GraphOptions_DrawGridLines_MinorGridLines.Text = rm.GetString("&MinorGridLines");
            menuItem_GraphOptions_DrawGridLines_MajorGridLines.Text = rm.GetString("&MajorGridLines");

            // device
            menuItem_Device.Text = rm.GetString("Device");

            menuItem_Device_ConnectionConfig.Text = rm.GetString("ConnectionConfiguration");

            menuItem_Device_SendCurve.Text = rm.GetString("&SendCurve");

            menuItem_Device_ExtractCurve.Text = rm.GetString("ExtractCurve");
            menuItem_Device_ExtractCurve_Curve1.Text = string.Format("{0} 1", rm.GetString("Curve"));
            menuItem_Device_ExtractCurve_Curve2.Text = string.Format("{0} 2", rm.GetString("Curve"));
            menuItem_Device_ExtractCurve_Curve3.Text = string.Format("{0} 3", rm.GetString("Curve"));
            menuItem_Device_ExtractCurve_Curve4.Text = string.Format("{0} 4", rm.GetString("Curve"));

            // language
            menuItem_Language.Text = rm.GetString("&Language");

            // help
            menuItem_Help.Text = rm.GetString("&Help");
            
            menuItem_Help_HelpContent.Text = rm.GetString("&HelpContent");
            
            menuItem_Help_About.Text = rm.GetString("&About");
           
            // file dialogs
            openCurveDialog1.Title = rm.GetString("OpenCurve");
            saveCurveDialog1.Title = rm.GetString("SaveCurve");
            
            // form and zedgraph
            TabText = rm.GetString("FennoZaPx40UserProgrammableCurveTool");
            Text = TabText;
            zg1.GraphPane.Title.Text = rm.GetString("CurvePlot");
            zg1.GraphPane.XAxis.Title.Text =rm.GetString("GridViewPointsQColumn");
            zg1.GraphPane.YAxis.Title.Text = rm.GetString("GridViewPointsTColumn");
            zg1.Invalidate();
        }

        /// <summary>
        /// Runs for the ChangeLanguage command that changeLanguageItemClick executes; the info form
        /// is updated only when it already exists, so a language switch never creates it.
        /// </summary>
        [CommandHandler("ChangeLanguage")]
        public void OnChangeLanguage(object sender, EventArgs args)
        {
            ChangeLanguage(LanguageResources.Manager);
            if (null != pCurveInfoForm)
            {
                pCurveInfoForm.ChangeLanguage(LanguageResources.Manager);
            }
        }
        #endregion

        //open Formula editor
        private void startCurveFormulaForm(bool ParentOpensFormula)
        {
            try
            {
                // The formula form works on mDocument directly; exceptions from creating or
                // showing it are swallowed.
                var form = new CurveFormulaForm(mDocument);
                form.ParentOpensFile = ParentOpensFormula;
                form.ShowDialog(this);
                form.Dispose();
            }
            catch (Exception)
            {
            }
        }

        // FirstShow
        private void CurveGraphForm_Shown(object sender, EventArgs e)
        {
            // The argument list starts with the program path, so the scan looks at all arguments
            // and acts on the first one ending in .xml, .crv or .csv, case-insensitively. For
            // "app.exe notes.txt b.csv c.crv" only b.csv is loaded. An existing .xml file opens
            // the formula form without being handed the path; a missing file shows InternalError
            // and ends the scan; an exception while loading moves on to the next argument.
            var args = System.Environment.GetCommandLineArgs();

            foreach(var a in args)
            {
                if (a.EndsWith(".xml", StringComparison.InvariantCultureIgnoreCase))
                {
                    if (File.Exists(a))
                    {
                        bool ParentOpensFormula = false;
                        startCurveFormulaForm(ParentOpensFormula);
                    }
                    else
                    {
                        System.Windows.Forms.MessageBox.Show(this, LanguageResources.GetString("InternalError"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    break;
                }
                else if (a.EndsWith(".crv", StringComparison.InvariantCultureIgnoreCase))
                {
                    try
                    {
                        if (File.Exists(a))
                        {
                            AddNewCurveFromFileToDocument(a);
                        }
                        else
                        {
                            System.Windows.Forms.MessageBox.Show(this, LanguageResources.GetString("InternalError"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                    catch (Exception)
                    {
                        continue;
                    }
                    break;
                }
                else if (a.EndsWith(".csv", StringComparison.InvariantCultureIgnoreCase))
                {
                    try
                    {
                        if (File.Exists(a))
                        {
                            AddNewCurveFromFileToDocument(a);
                        }
                        else
                        {
                            System.Windows.Forms.MessageBox.Show(this, LanguageResources.GetString("InternalError"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                    catch (Exception)
                    {
                        continue;
                    }
                    break;
                }
            }
        }

        #region Designer

        /// <summary>
        /// Container for designer components that need disposal, such as the context menu strip;
        /// disposed in Dispose.
        /// </summary>
        private IContainer components;
        private SplitContainer splitContainer1;
        /// <summary>
        /// Checkbox list of curves: each row's Tag holds its Curve, its check state decides whether
        /// the curve is plotted, and it sorts rows by name.
        /// </summary>
        private ListView Curveslist;
        private ColumnHeader columnName;
        private ColumnHeader columnDescription;
        /// <summary>
        /// The graph control; each plotted LineItem's Tag holds the Curve it was built from.
        /// </summary>
        private ZedGraphControl zg1;
        private ContextMenuStrip contextMenuStrip1;
        private ToolStripMenuItem mContextMenu_Close;
        private MenuStrip menuStrip;
        private ToolStripMenuItem menuItem_File;
        private ToolStripMenuItem menuItem_File_New;
        private ToolStripMenuItem mContextMenu_InputTable;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripMenuItem menuItem_File_CloseCurve;
        private ToolStripSeparator toolStripSeparator4;
        private ToolStripMenuItem menuItem_File_Save;
        private ToolStripMenuItem menuItem_File_SaveAs;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripMenuItem menuItem_File_Exit;
        /// <summary>
        /// Open dialog for .crv and .csv curves, starting in a relative Curves directory.
        /// </summary>
        private OpenFileDialog openCurveDialog1;
        /// <summary>
        /// Save dialog whose FileOk handler performs the write; its filter is replaced by
        /// SaveAsCurve before each use.
        /// </summary>
        private SaveFileDialog saveCurveDialog1;
        /// <summary>
        /// Save dialog with no FileOk handler, used only to collect a path for a curve extracted
        /// from the device.
        /// </summary>
        private SaveFileDialog saveCurveDialogOnlyFileName;
        private ToolStripMenuItem menuItem_View;
        private ToolStripMenuItem menuItem_View_ShowCurveDetails;
        private ToolStripMenuItem menuItem_View_ShowFormulaEditor;
        private ToolStripMenuItem menuItem_Help;
        private ToolStripMenuItem menuItem_Help_HelpContent;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripMenuItem menuItem_Help_About;
        private ToolStripMenuItem mContextMenu_ShowDetails;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripMenuItem mContextMenu_NewCurve;
        private ToolStripMenuItem menuItem_GraphOptions;
        private ToolStripMenuItem menuItem_GraphOptions_XAxisScale;
        private ToolStripMenuItem menuItem_GraphOptions_XAxisScale_Linear;
        private ToolStripMenuItem menuItem_GraphOptions_XAxisScale_Logarithmic;
        private ToolStripMenuItem menuItem_GraphOptions_YAxisScale;
        private ToolStripMenuItem menuItem_GraphOptions_YAxisScale_Linear;
        private ToolStripMenuItem menuItem_GraphOptions_YAxisScale_Logarithmic;
        private ToolStripMenuItem menuItem_GraphOptions_DrawGridLines;
        private ToolStripMenuItem menuItem_GraphOptions_DrawGridLines_MajorGridLines;
        private ToolStripMenuItem menuItem_GraphOptions_DrawGridLines_MinorGridLines;
        private ToolStripMenuItem menuItem_File_Save_InputTableView;
        private ToolStripMenuItem menuItem_File_Save_ProductView;
        private ToolStripMenuItem menuItem_File_SaveAs_InputTableView;
        private ToolStripMenuItem menuItem_File_SaveAs_ProductView;
        private ToolStripMenuItem menuItem_Device;
        private ToolStripMenuItem menuItem_Device_ConnectionConfig;
        private ToolStripMenuItem menuItem_Device_SendCurve;
        private ToolStripMenuItem menuItem_Device_ExtractCurve;
        private ToolStripMenuItem menuItem_File_SaveAs_DccFile;
        private ToolStripMenuItem menuItem_File_New_Formula;
        private ToolStripMenuItem menuItem_File_New_InputTable;
        private ToolStripMenuItem menuItem_Language;
        private ToolStripMenuItem menuItem_Device_ExtractCurve_Curve1;
        private ToolStripMenuItem menuItem_Device_ExtractCurve_Curve2;
        private ToolStripMenuItem menuItem_Device_ExtractCurve_Curve3;
        private ToolStripMenuItem menuItem_Device_ExtractCurve_Curve4;
        private ToolStripMenuItem menuItem_File_Print;
        private ToolStripSeparator toolStripSeparator6;
        private ToolStripMenuItem menuItem_File_PrintPreview;
        private ToolStripMenuItem menuItem_File_PageSetup;
        private ToolStripMenuItem mContextMenu_Open;
        private ToolStripMenuItem openToolStripMenuItem1;
        private ToolStripMenuItem mContextMenu_Formula;
        private ColumnHeader columnFileName;

        /// <summary>
        /// Disposes the designer container and its components, then the base docking content.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: a horizontal split with the menu strip and curve list on top and the
        /// graph below. The list shows checkboxes and allows one selected row, the graph zooms with
        /// the left button and pans with Shift or the middle button, and the window docks to any
        /// side or as a document with its close button hidden. All event handlers used by this form
        /// are wired here.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            var resources = new ComponentResourceManager(typeof(CurveGraphForm));
            splitContainer1 = new SplitContainer();
            Curveslist = new ListView();
            columnName = new ColumnHeader();
            columnFileName = new ColumnHeader();
            columnDescription = new ColumnHeader();
            contextMenuStrip1 = new ContextMenuStrip(components);
            mContextMenu_NewCurve = new ToolStripMenuItem();
            mContextMenu_ShowDetails = new ToolStripMenuItem();
            toolStripSeparator2 = new ToolStripSeparator();
            mContextMenu_Close = new ToolStripMenuItem();
            menuStrip = new MenuStrip();
            menuItem_File = new ToolStripMenuItem();
            menuItem_File_New = new ToolStripMenuItem();
            menuItem_File_New_Formula = new ToolStripMenuItem();
            menuItem_File_New_InputTable = new ToolStripMenuItem();
            mContextMenu_Open = new ToolStripMenuItem();
            mContextMenu_Formula = new ToolStripMenuItem();
            mContextMenu_InputTable = new ToolStripMenuItem();
            toolStripSeparator3 = new ToolStripSeparator();
            menuItem_File_CloseCurve = new ToolStripMenuItem();
            toolStripSeparator4 = new ToolStripSeparator();
            menuItem_File_Save = new ToolStripMenuItem();
            menuItem_File_Save_InputTableView = new ToolStripMenuItem();
            menuItem_File_Save_ProductView = new ToolStripMenuItem();
            menuItem_File_SaveAs = new ToolStripMenuItem();
            menuItem_File_SaveAs_InputTableView = new ToolStripMenuItem();
            menuItem_File_SaveAs_ProductView = new ToolStripMenuItem();
            menuItem_File_SaveAs_DccFile = new ToolStripMenuItem();
            toolStripSeparator5 = new ToolStripSeparator();
            menuItem_File_PageSetup = new ToolStripMenuItem();
            menuItem_File_PrintPreview = new ToolStripMenuItem();
            menuItem_File_Print = new ToolStripMenuItem();
            toolStripSeparator6 = new ToolStripSeparator();
            menuItem_File_Exit = new ToolStripMenuItem();
            menuItem_View = new ToolStripMenuItem();
            menuItem_View_ShowCurveDetails = new ToolStripMenuItem();
            menuItem_View_ShowFormulaEditor = new ToolStripMenuItem();
            menuItem_GraphOptions = new ToolStripMenuItem();
            menuItem_GraphOptions_XAxisScale = new ToolStripMenuItem();
            menuItem_GraphOptions_XAxisScale_Linear = new ToolStripMenuItem();
            menuItem_GraphOptions_XAxisScale_Logarithmic = new ToolStripMenuItem();
            menuItem_GraphOptions_YAxisScale = new ToolStripMenuItem();
            menuItem_GraphOptions_YAxisScale_Linear = new ToolStripMenuItem();
            menuItem_GraphOptions_YAxisScale_Logarithmic = new ToolStripMenuItem();
            menuItem_GraphOptions_DrawGridLines = new ToolStripMenuItem();
            menuItem_GraphOptions_DrawGridLines_MajorGridLines = new ToolStripMenuItem();
            menuItem_GraphOptions_DrawGridLines_MinorGridLines = new ToolStripMenuItem();
            menuItem_Device = new ToolStripMenuItem();
            menuItem_Device_ConnectionConfig = new ToolStripMenuItem();
            menuItem_Device_SendCurve = new ToolStripMenuItem();
            menuItem_Device_ExtractCurve = new ToolStripMenuItem();
            menuItem_Device_ExtractCurve_Curve1 = new ToolStripMenuItem();
            menuItem_Device_ExtractCurve_Curve2 = new ToolStripMenuItem();
            menuItem_Device_ExtractCurve_Curve3 = new ToolStripMenuItem();
            menuItem_Device_ExtractCurve_Curve4 = new ToolStripMenuItem();
            menuItem_Language = new ToolStripMenuItem();
            menuItem_Help = new ToolStripMenuItem();
            menuItem_Help_HelpContent = new ToolStripMenuItem();
            toolStripSeparator1 = new ToolStripSeparator();
            menuItem_Help_About = new ToolStripMenuItem();
            zg1 = new ZedGraphControl();
            openCurveDialog1 = new OpenFileDialog();
            saveCurveDialog1 = new SaveFileDialog();
            saveCurveDialogOnlyFileName = new SaveFileDialog();
            openToolStripMenuItem1 = new ToolStripMenuItem();
            splitContainer1.Panel1.SuspendLayout();
            splitContainer1.Panel2.SuspendLayout();
            splitContainer1.SuspendLayout();
            contextMenuStrip1.SuspendLayout();
            menuStrip.SuspendLayout();
            SuspendLayout();
            // 
            // splitContainer1
            // 
            splitContainer1.Dock = DockStyle.Fill;
            splitContainer1.Location = new Point(0, 0);
            splitContainer1.Name = "splitContainer1";
            splitContainer1.Orientation = Orientation.Horizontal;
            splitContainer1.Panel1.Controls.Add(Curveslist);
            splitContainer1.Panel1.Controls.Add(menuStrip);
            splitContainer1.Panel2.Controls.Add(zg1);
            splitContainer1.Size = new Size(538, 463);
            splitContainer1.SplitterDistance = 112;
            splitContainer1.TabIndex = 0;
            // 
            // Curveslist
            // 
            Curveslist.CheckBoxes = true;
            Curveslist.Columns.AddRange(new ColumnHeader[] {
                columnName,
                columnFileName,
                columnDescription});
            Curveslist.ContextMenuStrip = contextMenuStrip1;
            Curveslist.Dock = DockStyle.Fill;
            Curveslist.FullRowSelect = true;
            Curveslist.GridLines = true;
            Curveslist.HideSelection = false;
            Curveslist.Location = new Point(0, 21);
            Curveslist.MultiSelect = false;
            Curveslist.Name = "Curveslist";
            Curveslist.Size = new Size(538, 91);
            Curveslist.Sorting = SortOrder.Ascending;
            Curveslist.TabIndex = 1;
            Curveslist.UseCompatibleStateImageBehavior = false;
            Curveslist.View = System.Windows.Forms.View.Details;
            Curveslist.ItemChecked += Curveslist_ItemChecked;
            Curveslist.SelectedIndexChanged += Curveslist_SelectedIndexChanged;
            Curveslist.ItemCheck += Curveslist_ItemCheck;
            // 
            // columnName
            // 
            columnName.Text = "Curve Name";
            columnName.Width = 150;
            // 
            // columnFileName
            // 
            columnFileName.Text = "File Name";
            columnFileName.Width = 150;
            // 
            // columnDescription
            // 
            columnDescription.Text = "Curve Description";
            columnDescription.Width = 258;
            // 
            // contextMenuStrip1
            // 
            contextMenuStrip1.Items.AddRange(new ToolStripItem[] {
                mContextMenu_NewCurve,
                mContextMenu_ShowDetails,
                toolStripSeparator2,
                mContextMenu_Close});
            contextMenuStrip1.Name = "contextMenuStrip1";
            contextMenuStrip1.Size = new Size(168, 76);
            // 
            // mContextMenu_NewCurve
            // 
            mContextMenu_NewCurve.Name = "mContextMenu_NewCurve";
            mContextMenu_NewCurve.Size = new Size(167, 22);
            mContextMenu_NewCurve.Text = "New Curve";
            mContextMenu_NewCurve.Click += ContextMenu_NewCurve_Click;
            // 
            // mContextMenu_ShowDetails
            // 
            mContextMenu_ShowDetails.Name = "mContextMenu_ShowDetails";
            mContextMenu_ShowDetails.Size = new Size(167, 22);
            mContextMenu_ShowDetails.Text = "Show Curve Details";
            mContextMenu_ShowDetails.Click += ShowCurveDetailsButton_Click;
            // 
            // toolStripSeparator2
            // 
            toolStripSeparator2.Name = "toolStripSeparator2";
            toolStripSeparator2.Size = new Size(164, 6);
            // 
            // mContextMenu_Close
            // 
            mContextMenu_Close.Image = CCT.Properties.Resources.DeleteHS;
            mContextMenu_Close.Name = "mContextMenu_Close";
            mContextMenu_Close.Size = new Size(167, 22);
            mContextMenu_Close.Text = "Close";
            mContextMenu_Close.Click += ContextMenuClose_Click;
            // 
            // menuStrip
            // 
            menuStrip.Items.AddRange(new ToolStripItem[] {
                menuItem_File,
                menuItem_View,
                menuItem_GraphOptions,
                menuItem_Device,
                menuItem_Language,
                menuItem_Help});
            menuStrip.LayoutStyle = ToolStripLayoutStyle.Flow;
            menuStrip.Location = new Point(0, 0);
            menuStrip.Name = "menuStrip";
            menuStrip.Size = new Size(538, 21);
            menuStrip.TabIndex = 9;
            menuStrip.Text = "menuStrip";
            // 
            // menuItem_File
            // 
            menuItem_File.DisplayStyle = ToolStripItemDisplayStyle.Text;
            menuItem_File.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_File_New,
                mContextMenu_Open,
                toolStripSeparator3,
                menuItem_File_CloseCurve,
                toolStripSeparator4,
                menuItem_File_Save,
                menuItem_File_SaveAs,
                toolStripSeparator5,
                menuItem_File_PageSetup,
                menuItem_File_PrintPreview,
                menuItem_File_Print,
                toolStripSeparator6,
                menuItem_File_Exit});
            menuItem_File.Image = (Image)resources.GetObject("menuItem_File.Image");
            menuItem_File.ImageTransparentColor = Color.Magenta;
            menuItem_File.Name = "menuItem_File";
            menuItem_File.Size = new Size(35, 17);
            menuItem_File.Text = "&File";
            // 
            // menuItem_File_New
            // 
            menuItem_File_New.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_File_New_Formula,
                menuItem_File_New_InputTable});
            menuItem_File_New.Image = CCT.Properties.Resources.NewDocumentHS;
            menuItem_File_New.Name = "menuItem_File_New";
            menuItem_File_New.Size = new Size(137, 22);
            menuItem_File_New.Text = "&New";
            // 
            // menuItem_File_New_Formula
            // 
            menuItem_File_New_Formula.Image = CCT.Properties.Resources.GenerateHS;
            menuItem_File_New_Formula.Name = "menuItem_File_New_Formula";
            menuItem_File_New_Formula.Size = new Size(129, 22);
            menuItem_File_New_Formula.Text = "Formula";
            menuItem_File_New_Formula.Click += FormulaEditorButton_Click;
            // 
            // menuItem_File_New_InputTable
            // 
            menuItem_File_New_InputTable.ImageScaling = ToolStripItemImageScaling.None;
            menuItem_File_New_InputTable.Name = "menuItem_File_New_InputTable";
            menuItem_File_New_InputTable.Size = new Size(129, 22);
            menuItem_File_New_InputTable.Text = "Input Table";
            menuItem_File_New_InputTable.Click += mNewDataPoints_MenuTSMI_Click;
            // 
            // mContextMenu_Open
            // 
            mContextMenu_Open.DropDownItems.AddRange(new ToolStripItem[] {
                mContextMenu_Formula,
                mContextMenu_InputTable});
            mContextMenu_Open.Image = CCT.Properties.Resources.OpenHS;
            mContextMenu_Open.Name = "mContextMenu_Open";
            mContextMenu_Open.Size = new Size(137, 22);
            mContextMenu_Open.Text = "&Open";
            // 
            // mContextMenu_Formula
            // 
            mContextMenu_Formula.Image = CCT.Properties.Resources.GenerateHS;
            mContextMenu_Formula.Name = "mContextMenu_Formula";
            mContextMenu_Formula.Size = new Size(129, 22);
            mContextMenu_Formula.Text = "Formula";
            mContextMenu_Formula.Click += formulaToolStripMenuItem_Click;
            // 
            // mContextMenu_InputTable
            // 
            mContextMenu_InputTable.Name = "mContextMenu_InputTable";
            mContextMenu_InputTable.Size = new Size(129, 22);
            mContextMenu_InputTable.Text = "Input Table";
            mContextMenu_InputTable.Click += OpenUserCurveMenuItem_Click;
            // 
            // toolStripSeparator3
            // 
            toolStripSeparator3.Name = "toolStripSeparator3";
            toolStripSeparator3.Size = new Size(134, 6);
            // 
            // menuItem_File_CloseCurve
            // 
            menuItem_File_CloseCurve.Image = CCT.Properties.Resources.DeleteHS;
            menuItem_File_CloseCurve.Name = "menuItem_File_CloseCurve";
            menuItem_File_CloseCurve.Size = new Size(137, 22);
            menuItem_File_CloseCurve.Text = "&Close Curve";
            menuItem_File_CloseCurve.Click += CloseMenuItem_Click;
            // 
            // toolStripSeparator4
            // 
            toolStripSeparator4.Name = "toolStripSeparator4";
            toolStripSeparator4.Size = new Size(134, 6);
            // 
            // menuItem_File_Save
            // 
            menuItem_File_Save.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_File_Save_InputTableView,
                menuItem_File_Save_ProductView});
            menuItem_File_Save.Image = CCT.Properties.Resources.SaveHS;
            menuItem_File_Save.Name = "menuItem_File_Save";
            menuItem_File_Save.Size = new Size(137, 22);
            menuItem_File_Save.Text = "&Save";
            menuItem_File_Save.DropDownOpening += SaveMenuItem_DropDownOpening;
            // 
            // menuItem_File_Save_InputTableView
            // 
            menuItem_File_Save_InputTableView.Name = "menuItem_File_Save_InputTableView";
            menuItem_File_Save_InputTableView.Size = new Size(154, 22);
            menuItem_File_Save_InputTableView.Text = "&Input Table View";
            menuItem_File_Save_InputTableView.Click += saveUserViewToolStripMenuItem_Click;
            // 
            // menuItem_File_Save_ProductView
            // 
            menuItem_File_Save_ProductView.Name = "menuItem_File_Save_ProductView";
            menuItem_File_Save_ProductView.Size = new Size(154, 22);
            menuItem_File_Save_ProductView.Text = "&Product View";
            menuItem_File_Save_ProductView.Click += saveProductViewToolStripMenuItem_Click;
            // 
            // menuItem_File_SaveAs
            // 
            menuItem_File_SaveAs.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_File_SaveAs_InputTableView,
                menuItem_File_SaveAs_ProductView,
                menuItem_File_SaveAs_DccFile});
            menuItem_File_SaveAs.Name = "menuItem_File_SaveAs";
            menuItem_File_SaveAs.Size = new Size(137, 22);
            menuItem_File_SaveAs.Text = "Save &As...";
            menuItem_File_SaveAs.DropDownOpening += SaveMenuItem_DropDownOpening;
            // 
            // menuItem_File_SaveAs_InputTableView
            // 
            menuItem_File_SaveAs_InputTableView.Name = "menuItem_File_SaveAs_InputTableView";
            menuItem_File_SaveAs_InputTableView.Size = new Size(154, 22);
            menuItem_File_SaveAs_InputTableView.Text = "Input Table View";
            menuItem_File_SaveAs_InputTableView.Click += saveAsUserViewToolStripMenuItem_Click;
            // 
            // menuItem_File_SaveAs_ProductView
            // 
            menuItem_File_SaveAs_ProductView.Name = "menuItem_File_SaveAs_ProductView";
            menuItem_File_SaveAs_ProductView.Size = new Size(154, 22);
            menuItem_File_SaveAs_ProductView.Text = "Product View";
            menuItem_File_SaveAs_ProductView.Click += saveAsProductViewToolStripMenuItem_Click;
            // 
            // menuItem_File_SaveAs_DccFile
            // 
            menuItem_File_SaveAs_DccFile.Name = "menuItem_File_SaveAs_DccFile";
            menuItem_File_SaveAs_DccFile.Size = new Size(154, 22);
            menuItem_File_SaveAs_DccFile.Text = "Dcc File";
            menuItem_File_SaveAs_DccFile.Click += saveAsDccFileToolStripMenuItem_Click_1;
            // 
            // toolStripSeparator5
            // 
            toolStripSeparator5.Name = "toolStripSeparator5";
            toolStripSeparator5.Size = new Size(134, 6);
            // 
            // menuItem_File_PageSetup
            // 
            menuItem_File_PageSetup.Name = "menuItem_File_PageSetup";
            menuItem_File_PageSetup.Size = new Size(137, 22);
            menuItem_File_PageSetup.Text = "Page Setup";
            menuItem_File_PageSetup.Click += pageSetupToolStripMenuItem_Click;
            // 
            // menuItem_File_PrintPreview
            // 
            menuItem_File_PrintPreview.Name = "menuItem_File_PrintPreview";
            menuItem_File_PrintPreview.Size = new Size(137, 22);
            menuItem_File_PrintPreview.Text = "Print Preview";
            menuItem_File_PrintPreview.Click += printPreviewToolStripMenuItem_Click;
            // 
            // menuItem_File_Print
            // 
            menuItem_File_Print.Name = "menuItem_File_Print";
            menuItem_File_Print.Size = new Size(137, 22);
            menuItem_File_Print.Text = "Print...";
            menuItem_File_Print.Click += printToolStripMenuItem_Click;
            // 
            // toolStripSeparator6
            // 
            toolStripSeparator6.Name = "toolStripSeparator6";
            toolStripSeparator6.Size = new Size(134, 6);
            // 
            // menuItem_File_Exit
            // 
            menuItem_File_Exit.Name = "menuItem_File_Exit";
            menuItem_File_Exit.Size = new Size(137, 22);
            menuItem_File_Exit.Text = "&Exit";
            menuItem_File_Exit.Click += ExitMenuItem_Click;
            // 
            // menuItem_View
            // 
            menuItem_View.DisplayStyle = ToolStripItemDisplayStyle.Text;
            menuItem_View.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_View_ShowCurveDetails,
                menuItem_View_ShowFormulaEditor});
            menuItem_View.Image = (Image)resources.GetObject("menuItem_View.Image");
            menuItem_View.ImageTransparentColor = Color.Magenta;
            menuItem_View.Name = "menuItem_View";
            menuItem_View.Size = new Size(41, 17);
            menuItem_View.Text = "&View";
            // 
            // menuItem_View_ShowCurveDetails
            // 
            menuItem_View_ShowCurveDetails.Image = CCT.Properties.Resources.GraphHS;
            menuItem_View_ShowCurveDetails.Name = "menuItem_View_ShowCurveDetails";
            menuItem_View_ShowCurveDetails.Size = new Size(172, 22);
            menuItem_View_ShowCurveDetails.Text = "Show &Curve Details";
            menuItem_View_ShowCurveDetails.Click += ShowCurveDetailsButton_Click;
            // 
            // menuItem_View_ShowFormulaEditor
            // 
            menuItem_View_ShowFormulaEditor.Image = CCT.Properties.Resources.GenerateHS;
            menuItem_View_ShowFormulaEditor.Name = "menuItem_View_ShowFormulaEditor";
            menuItem_View_ShowFormulaEditor.Size = new Size(172, 22);
            menuItem_View_ShowFormulaEditor.Text = "Show &Formula Editor";
            menuItem_View_ShowFormulaEditor.Click += FormulaEditorButton_Click;
            // 
            // menuItem_GraphOptions
            // 
            menuItem_GraphOptions.DisplayStyle = ToolStripItemDisplayStyle.Text;
            menuItem_GraphOptions.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_GraphOptions_XAxisScale,
                menuItem_GraphOptions_YAxisScale,
                menuItem_GraphOptions_DrawGridLines});
            menuItem_GraphOptions.Image = (Image)resources.GetObject("menuItem_GraphOptions.Image");
            menuItem_GraphOptions.ImageTransparentColor = Color.Magenta;
            menuItem_GraphOptions.Name = "menuItem_GraphOptions";
            menuItem_GraphOptions.Size = new Size(88, 17);
            menuItem_GraphOptions.Text = "&Graph Options";
            // 
            // menuItem_GraphOptions_XAxisScale
            // 
            menuItem_GraphOptions_XAxisScale.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_GraphOptions_XAxisScale_Linear,
                menuItem_GraphOptions_XAxisScale_Logarithmic});
            menuItem_GraphOptions_XAxisScale.Name = "menuItem_GraphOptions_XAxisScale";
            menuItem_GraphOptions_XAxisScale.Size = new Size(148, 22);
            menuItem_GraphOptions_XAxisScale.Text = "&X Axis Scale";
            // 
            // menuItem_GraphOptions_XAxisScale_Linear
            // 
            menuItem_GraphOptions_XAxisScale_Linear.Name = "menuItem_GraphOptions_XAxisScale_Linear";
            menuItem_GraphOptions_XAxisScale_Linear.Size = new Size(128, 22);
            menuItem_GraphOptions_XAxisScale_Linear.Text = "L&inear";
            menuItem_GraphOptions_XAxisScale_Linear.Click += SetXLinearButton_Click;
            // 
            // menuItem_GraphOptions_XAxisScale_Logarithmic
            // 
            menuItem_GraphOptions_XAxisScale_Logarithmic.Name = "menuItem_GraphOptions_XAxisScale_Logarithmic";
            menuItem_GraphOptions_XAxisScale_Logarithmic.Size = new Size(128, 22);
            menuItem_GraphOptions_XAxisScale_Logarithmic.Text = "L&ogarithmic";
            menuItem_GraphOptions_XAxisScale_Logarithmic.Click += SetXLogarithmicButton_Click;
            // 
            // menuItem_GraphOptions_YAxisScale
            // 
            menuItem_GraphOptions_YAxisScale.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_GraphOptions_YAxisScale_Linear,
                menuItem_GraphOptions_YAxisScale_Logarithmic});
            menuItem_GraphOptions_YAxisScale.Name = "menuItem_GraphOptions_YAxisScale";
            menuItem_GraphOptions_YAxisScale.Size = new Size(148, 22);
            menuItem_GraphOptions_YAxisScale.Text = "&Y Axis Scale";
            // 
            // menuItem_GraphOptions_YAxisScale_Linear
            // 
            menuItem_GraphOptions_YAxisScale_Linear.Name = "menuItem_GraphOptions_YAxisScale_Linear";
            menuItem_GraphOptions_YAxisScale_Linear.Size = new Size(128, 22);
            menuItem_GraphOptions_YAxisScale_Linear.Text = "L&inear";
            menuItem_GraphOptions_YAxisScale_Linear.Click += SetYLinearButton_Click;
            // 
            // menuItem_GraphOptions_YAxisScale_Logarithmic
            // 
            menuItem_GraphOptions_YAxisScale_Logarithmic.Name = "menuItem_GraphOptions_YAxisScale_Logarithmic";
            menuItem_GraphOptions_YAxisScale_Logarithmic.Size = new Size(128, 22);
            menuItem_GraphOptions_YAxisScale_Logarithmic.Text = "L&ogarithmic";
            menuItem_GraphOptions_YAxisScale_Logarithmic.Click += SetYLogarithmicButton_Click;
            // 
            // menuItem_GraphOptions_DrawGridLines
            // 
            menuItem_GraphOptions_DrawGridLines.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_GraphOptions_DrawGridLines_MajorGridLines,
                menuItem_GraphOptions_DrawGridLines_MinorGridLines});
            menuItem_GraphOptions_DrawGridLines.Name = "menuItem_GraphOptions_DrawGridLines";
            menuItem_GraphOptions_DrawGridLines.Size = new Size(148, 22);
            menuItem_GraphOptions_DrawGridLines.Text = "Draw &Grid Lines";
            // 
            // menuItem_GraphOptions_DrawGridLines_MajorGridLines
            // 
            menuItem_GraphOptions_DrawGridLines_MajorGridLines.Name = "menuItem_GraphOptions_DrawGridLines_MajorGridLines";
            menuItem_GraphOptions_DrawGridLines_MajorGridLines.Size = new Size(150, 22);
            menuItem_GraphOptions_DrawGridLines_MajorGridLines.Text = "M&ajor Grid Lines";
            menuItem_GraphOptions_DrawGridLines_MajorGridLines.Click += DrawMajorGridLinesButton_Click;
            // 
            // menuItem_GraphOptions_DrawGridLines_MinorGridLines
            // 
            menuItem_GraphOptions_DrawGridLines_MinorGridLines.Name = "menuItem_GraphOptions_DrawGridLines_MinorGridLines";
            menuItem_GraphOptions_DrawGridLines_MinorGridLines.Size = new Size(150, 22);
            menuItem_GraphOptions_DrawGridLines_MinorGridLines.Text = "M&inor Grid Lines";
            menuItem_GraphOptions_DrawGridLines_MinorGridLines.Click += DrawMinorGridLinesButton_Click;
            // 
            // menuItem_Device
            // 
            menuItem_Device.DisplayStyle = ToolStripItemDisplayStyle.Text;
            menuItem_Device.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_Device_ConnectionConfig,
                menuItem_Device_SendCurve,
                menuItem_Device_ExtractCurve});
            menuItem_Device.Image = (Image)resources.GetObject("menuItem_Device.Image");
            menuItem_Device.ImageTransparentColor = Color.Magenta;
            menuItem_Device.Name = "menuItem_Device";
            menuItem_Device.Size = new Size(51, 17);
            menuItem_Device.Text = "&Device";
            // 
            // menuItem_Device_ConnectionConfig
            // 
            menuItem_Device_ConnectionConfig.Name = "menuItem_Device_ConnectionConfig";
            menuItem_Device_ConnectionConfig.Size = new Size(196, 22);
            menuItem_Device_ConnectionConfig.Text = "&Connection Configuration";
            menuItem_Device_ConnectionConfig.Click += configurationToolStripMenuItem_Click;
            // 
            // menuItem_Device_SendCurve
            // 
            menuItem_Device_SendCurve.Name = "menuItem_Device_SendCurve";
            menuItem_Device_SendCurve.Size = new Size(196, 22);
            menuItem_Device_SendCurve.Text = "&Send Curve";
            menuItem_Device_SendCurve.Click += SendCurveToolStripMenuItem_Click;
            // 
            // menuItem_Device_ExtractCurve
            // 
            menuItem_Device_ExtractCurve.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_Device_ExtractCurve_Curve1,
                menuItem_Device_ExtractCurve_Curve2,
                menuItem_Device_ExtractCurve_Curve3,
                menuItem_Device_ExtractCurve_Curve4});
            menuItem_Device_ExtractCurve.Name = "menuItem_Device_ExtractCurve";
            menuItem_Device_ExtractCurve.Size = new Size(196, 22);
            menuItem_Device_ExtractCurve.Text = "&Extract Curve";
            // 
            // menuItem_Device_ExtractCurve_Curve1
            // 
            menuItem_Device_ExtractCurve_Curve1.Name = "menuItem_Device_ExtractCurve_Curve1";
            menuItem_Device_ExtractCurve_Curve1.Size = new Size(112, 22);
            menuItem_Device_ExtractCurve_Curve1.Text = "Curve 1";
            menuItem_Device_ExtractCurve_Curve1.Click += UploadCurveToolStripMenuItem_Click;
            // 
            // menuItem_Device_ExtractCurve_Curve2
            // 
            menuItem_Device_ExtractCurve_Curve2.Name = "menuItem_Device_ExtractCurve_Curve2";
            menuItem_Device_ExtractCurve_Curve2.Size = new Size(112, 22);
            menuItem_Device_ExtractCurve_Curve2.Text = "Curve 2";
            menuItem_Device_ExtractCurve_Curve2.Click += UploadCurveToolStripMenuItem_Click;
            // 
            // menuItem_Device_ExtractCurve_Curve3
            // 
            menuItem_Device_ExtractCurve_Curve3.Name = "menuItem_Device_ExtractCurve_Curve3";
            menuItem_Device_ExtractCurve_Curve3.Size = new Size(112, 22);
            menuItem_Device_ExtractCurve_Curve3.Text = "Curve 3";
            menuItem_Device_ExtractCurve_Curve3.Click += UploadCurveToolStripMenuItem_Click;
            // 
            // menuItem_Device_ExtractCurve_Curve4
            // 
            menuItem_Device_ExtractCurve_Curve4.Name = "menuItem_Device_ExtractCurve_Curve4";
            menuItem_Device_ExtractCurve_Curve4.Size = new Size(112, 22);
            menuItem_Device_ExtractCurve_Curve4.Text = "Curve 4";
            menuItem_Device_ExtractCurve_Curve4.Click += UploadCurveToolStripMenuItem_Click;
            // 
            // menuItem_Language
            // 
            menuItem_Language.DisplayStyle = ToolStripItemDisplayStyle.Text;
            menuItem_Language.Name = "menuItem_Language";
            menuItem_Language.Size = new Size(66, 17);
            menuItem_Language.Text = "&Language";
            // 
            // menuItem_Help
            // 
            menuItem_Help.DisplayStyle = ToolStripItemDisplayStyle.Text;
            menuItem_Help.DropDownItems.AddRange(new ToolStripItem[] {
                menuItem_Help_HelpContent,
                toolStripSeparator1,
                menuItem_Help_About});
            menuItem_Help.Image = (Image)resources.GetObject("menuItem_Help.Image");
            menuItem_Help.ImageTransparentColor = Color.Magenta;
            menuItem_Help.Name = "menuItem_Help";
            menuItem_Help.Size = new Size(40, 17);
            menuItem_Help.Text = "&Help";
            // 
            // menuItem_Help_HelpContent
            // 
            menuItem_Help_HelpContent.Image = CCT.Properties.Resources.Help;
            menuItem_Help_HelpContent.Name = "menuItem_Help_HelpContent";
            menuItem_Help_HelpContent.Size = new Size(137, 22);
            menuItem_Help_HelpContent.Text = "Help &Content";
            menuItem_Help_HelpContent.Click += HelpContentMenuItem_Click;
            // 
            // toolStripSeparator1
            // 
            toolStripSeparator1.Name = "toolStripSeparator1";
            toolStripSeparator1.Size = new Size(134, 6);
            // 
            // menuItem_Help_About
            // 
            menuItem_Help_About.Name = "menuItem_Help_About";
            menuItem_Help_About.Size = new Size(137, 22);
            menuItem_Help_About.Text = "&About";
            menuItem_Help_About.Click += AboutMenuItem_Click;
            // 
            // zg1
            // 
            zg1.Dock = DockStyle.Fill;
            zg1.EditButtons = System.Windows.Forms.MouseButtons.Left;
            zg1.EditModifierKeys = Keys.Alt;
            zg1.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            zg1.IsAutoScrollRange = false;
            zg1.IsEnableHEdit = false;
            zg1.IsEnableHPan = true;
            zg1.IsEnableHZoom = true;
            zg1.IsEnableVEdit = false;
            zg1.IsEnableVPan = true;
            zg1.IsEnableVZoom = true;
            zg1.IsPrintFillPage = true;
            zg1.IsPrintKeepAspectRatio = true;
            zg1.IsScrollY2 = false;
            zg1.IsShowContextMenu = true;
            zg1.IsShowCopyMessage = true;
            zg1.IsShowCursorValues = false;
            zg1.IsShowHScrollBar = false;
            zg1.IsShowPointValues = false;
            zg1.IsShowVScrollBar = false;
            zg1.IsSynchronizeXAxes = false;
            zg1.IsSynchronizeYAxes = false;
            zg1.IsZoomOnMouseCenter = false;
            zg1.LinkButtons = System.Windows.Forms.MouseButtons.Left;
            zg1.LinkModifierKeys = Keys.Alt;
            zg1.Location = new Point(0, 0);
            zg1.Margin = new Padding(4);
            zg1.Name = "zg1";
            zg1.PanButtons = System.Windows.Forms.MouseButtons.Left;
            zg1.PanButtons2 = System.Windows.Forms.MouseButtons.Middle;
            zg1.PanModifierKeys = Keys.Shift;
            zg1.PanModifierKeys2 = Keys.None;
            zg1.PointDateFormat = "g";
            zg1.PointValueFormat = "G";
            zg1.ScrollMaxX = 0D;
            zg1.ScrollMaxY = 0D;
            zg1.ScrollMaxY2 = 0D;
            zg1.ScrollMinX = 0D;
            zg1.ScrollMinY = 0D;
            zg1.ScrollMinY2 = 0D;
            zg1.Size = new Size(538, 347);
            zg1.TabIndex = 1;
            zg1.ZoomButtons = System.Windows.Forms.MouseButtons.Left;
            zg1.ZoomButtons2 = System.Windows.Forms.MouseButtons.None;
            zg1.ZoomModifierKeys = Keys.None;
            zg1.ZoomModifierKeys2 = Keys.None;
            zg1.ZoomStepFraction = 0.1D;
            zg1.MouseDoubleClick += zg1_MouseDoubleClick;
            zg1.PointValueEvent += new ZedGraphControl.PointValueHandler(zg1_PointValueEvent);
            // 
            // openCurveDialog1
            // 
            openCurveDialog1.DefaultExt = "crv";
            openCurveDialog1.Filter = "Curve files (*.crv)|*crv|CSV files (*.csv)|*csv|All files (*.*)|*.*";
            openCurveDialog1.InitialDirectory = "Curves";
            openCurveDialog1.Title = "Open Curve";
            // 
            // saveCurveDialog1
            // 
            saveCurveDialog1.AddExtension = false;
            saveCurveDialog1.Filter = "Curve files (*.crv)|*crv|CSV files (*.csv)|*csv|All files (*.*)|*.*";
            saveCurveDialog1.InitialDirectory = "Curves";
            saveCurveDialog1.Title = "Save Curve";
            saveCurveDialog1.FileOk += saveFileDialog1_FileOk;
            // 
            // saveCurveDialogOnlyFileName
            // 
            saveCurveDialogOnlyFileName.AddExtension = false;
            saveCurveDialogOnlyFileName.Filter = "Curve files (*.crv)|*crv|CSV files (*.csv)|*csv|All files (*.*)|*.*";
            saveCurveDialogOnlyFileName.InitialDirectory = "Curves";
            saveCurveDialogOnlyFileName.Title = "Save Curve";
            // 
            // openToolStripMenuItem1
            // 
            openToolStripMenuItem1.Name = "openToolStripMenuItem1";
            openToolStripMenuItem1.Size = new Size(32, 19);
            // 
            // CurveGraphForm
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(538, 463);
            CloseButton = false;
            Controls.Add(splitContainer1);
            DockAreas = DockAreas.DockLeft | DockAreas.DockRight | DockAreas.DockTop | DockAreas.DockBottom | DockAreas.Document;
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            Icon = (Icon)resources.GetObject("$this.Icon");
            Name = "CurveGraphForm";
            ShowHint = DockState.Document;
            ShowIcon = false;
            ShowInTaskbar = false;
            TabText = "CurveGraphForm.TabText";
            Text = "CurveGraphForm.Text";
            Shown += CurveGraphForm_Shown;
            splitContainer1.Panel1.ResumeLayout(false);
            splitContainer1.Panel1.PerformLayout();
            splitContainer1.Panel2.ResumeLayout(false);
            splitContainer1.ResumeLayout(false);
            contextMenuStrip1.ResumeLayout(false);
            menuStrip.ResumeLayout(false);
            menuStrip.PerformLayout();
            ResumeLayout(false);
        }

        #endregion
    }
}
