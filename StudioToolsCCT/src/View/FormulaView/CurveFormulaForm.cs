/*
 * Edits one Formula, held in mFormula, through this dialog. SetFormula copies the formula into the
 * controls, and ReadFormula copies the controls back, parses the formula and merges the grid's
 * constant values, so every action that saves or generates reads first and stops if reading fails.
 * Generate passes the formula, the chosen template and the curve name to mDocument.GenerateCurve
 * and closes with OK only when it returns 0. Open and save go through file dialogs and
 * Formula.Open or Formula.Save, which both report success with 0. When shown, the dialog either
 * asks for a file at once (ParentOpensFile) or loads a .xml command-line argument.
 */
namespace Studio.Tools.CCT.View.FormulaView
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Globalization;
    using System.IO;
    using System.Windows.Forms;
    using Studio.Tools.CCT.Data;
    using Studio.Tools.CCT.Interface;
    using Studio.Tools.CCT.View.GraphView;
    using UserCurveTool.Languages;

    /// <summary>
    /// Formula editor dialog: name, expression, constants, characteristic and template of a
    /// formula; validates it, generates its curve into the document and opens or saves formula
    /// files.
    /// </summary>
    public class CurveFormulaForm : Form, IView
    {
        /// <summary>
        /// Q is the current of each generated point, set by CurveDocument.GenerateCurve; it is no
        /// constant the user gives.
        /// </summary>
        private const string QConstantName = "Q";

        private CurveDocument mDocument;
        private Formula mFormula;

        public CurveFormulaForm(CurveDocument document)
        {
            mDocument = document;
            InitializeComponent();
            // Must run before SetFormula: it fills the characteristic combo with its three items,
            // and setting SelectedIndex to 1 or 2 on an empty combo throws
            // ArgumentOutOfRangeException. It also fills the template list.
            ChangeLanguage(LanguageResources.Manager);
            SetFormula(NewFormula());
        }

        /// <summary>
        /// When set, the dialog asks for a formula file as it opens, and closes if none is chosen.
        /// </summary>
        public bool ParentOpensFile { get; set; }

        /// <summary>
        /// The .xml file given on the command line, which CurveGraphForm_Shown opens the editor for;
        /// the first editor shown without ParentOpensFile after it was given loads it.
        /// </summary>
        private static string sCommandLineFile;

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            // Array.Find gives null when no argument ends with .xml, and File.Exists(null) is
            // false, so the else branch is then skipped.
            string file = Array.Find(Environment.GetCommandLineArgs(), a => a.EndsWith(".xml", StringComparison.InvariantCultureIgnoreCase));
            if (ParentOpensFile && !OpenFormula())
            {
                Close();
            }
            else if (!ParentOpensFile && File.Exists(file) && file != sCommandLineFile)
            {
                // Recorded before loading, so the same file is not offered to a later editor even
                // if this load fails.
                sCommandLineFile = file;
                OpenFormula(file);
            }
        }

        private Formula NewFormula()
        {
            Formula formula = mDocument.NewFormula();
            formula.Expression = Formula.mDefaultExpression;
            formula.Parse();
            // Cleared last, after Expression and Parse, so a fresh formula opens with no star in
            // the title.
            formula.Modified = false;
            return formula;
        }

        /// <summary>
        /// Shows the formula in the controls.
        /// </summary>
        private void SetFormula(Formula formula)
        {
            mFormula = formula;
            mNameTextBox.Text = formula.Name;
            mExpressionTextBox.Text = formula.Expression;
            // The combo items follow the enum's numbers: index 0 is the select prompt for
            // eUnknown, 1 is Reset and 2 is Operate.
            mCharacteristicComboBox.SelectedIndex = (int)formula.CurveCharacteristicType;
            mDMTCheckBox.Checked = formula.DMTstate;
            // With Minimum left at 0 and Maximum set to 10000 in InitializeComponent, a DMT value
            // outside 0..10000 throws ArgumentOutOfRangeException here.
            mDMTxUpDown.Value = (decimal)formula.DMTx;
            mDMTyUpDown.Value = (decimal)formula.DMTy;
            FillConstants();
            UpdateTitle();
        }

        private void FillConstants()
        {
            // A cell left in edit would be read by the rows' removal after it is gone.
            mConstantsGrid.CancelEdit();
            // Rows are rebuilt from mFormula.Constants, so after a parse, names gone from the
            // expression disappear and new ones appear.
            mConstantsGrid.Rows.Clear();
            foreach (KeyValuePair<string, double> constant in mFormula.Constants)
            {
                // Q is skipped, so it never gets a row and is never given a value from the grid.
                if (QConstantName != constant.Key)
                {
                    // As text, so that a typed value reaches CellValidating instead of failing to
                    // parse as a double before it.
                    mConstantsGrid.Rows.Add(constant.Key, constant.Value.ToString("R"));
                }
            }
        }

        private void UpdateTitle()
        {
            // For example, an unsaved formula named "IEC" that has been edited gives
            // "<FormulaEditor text> [IEC]*". Once it is saved, the file name replaces the name.
            Text = string.Format("{0} [{1}]{2}", LanguageResources.GetString("FormulaEditor"),
                string.IsNullOrEmpty(mFormula.FileName) ? mFormula.Name : mFormula.FileName,
                mFormula.Modified ? "*" : string.Empty);
        }

        /// <summary>
        /// Takes the controls into the formula and parses it; an invalid expression is reported.
        /// </summary>
        private bool ReadFormula()
        {
            // EndEdit fails when the cell being edited is refused by CellValidating, so a
            // non-number stops the read before anything is written into the formula.
            if (!mConstantsGrid.EndEdit())
            {
                return false;
            }
            mFormula.Name = mNameTextBox.Text;
            mFormula.Expression = mExpressionTextBox.Text;
            // SelectedIndex is -1 when nothing is selected; Math.Max maps that to 0, which is
            // eUnknown.
            mFormula.CurveCharacteristicType = (eCurveCharacteristicType)Math.Max(0, mCharacteristicComboBox.SelectedIndex);
            mFormula.DMTstate = mDMTCheckBox.Checked;
            mFormula.DMTx = (double)mDMTxUpDown.Value;
            mFormula.DMTy = (double)mDMTyUpDown.Value;
            // Grid values are merged only after a successful parse, so they land on the constants
            // of the new expression.
            if (!mFormula.Parse())
            {
                CurveGraphForm.ShowMessageBoxAsError(this, LanguageResources.GetString("InvalidFormula"));
                return false;
            }

            // A row whose name is not a key of the parsed Constants is ignored, and a new key that
            // has no row keeps the value it already has.
            foreach (DataGridViewRow row in mConstantsGrid.Rows)
            {
                string name = Convert.ToString(row.Cells[0].Value);
                if (mFormula.Constants.ContainsKey(name))
                {
                    mFormula.Constants[name] = CurveConverts.ToDouble(row.Cells[1].Value);
                }
            }
            // Refreshing the grid shows the constants of the new expression and the values in
            // their stored form.
            FillConstants();
            UpdateTitle();
            return true;
        }

        private void mConstantsGrid_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            double value;
            // Only the value column is checked. NumberStyles.Float allows a sign, a decimal point,
            // an exponent and surrounding blanks but no group separators: "1e-3" passes, while
            // "1,000" fails in a culture whose decimal mark is a point. Cancel keeps the cell in
            // edit mode.
            if (1 == e.ColumnIndex && !double.TryParse(Convert.ToString(e.FormattedValue), NumberStyles.Float, CultureInfo.CurrentCulture, out value))
            {
                mConstantsGrid.Rows[e.RowIndex].ErrorText = LanguageResources.GetString("ValueIsNotANumber");
                e.Cancel = true;
            }
            else
            {
                mConstantsGrid.Rows[e.RowIndex].ErrorText = string.Empty;
            }
        }

        #region Buttons

        private void mValidateButton_Click(object sender, EventArgs e)
        {
            // The result is not needed: ReadFormula reports an invalid expression itself and
            // refreshes the grid and title on success.
            ReadFormula();
        }

        private void mGenerateButton_Click(object sender, EventArgs e)
        {
            if (!ReadFormula())
            {
                return;
            }

            int result;
            try
            {
                // SelectedItem may be null when no template is chosen; the return code below
                // covers that case.
                result = mDocument.GenerateCurve(mFormula, mTemplateComboBox.SelectedItem, mCurveNameTextBox.Text);
            }
            catch (Exception ex)
            {
                // Any exception raised while generating is shown after the InvalidFormula text,
                // and the dialog stays open so the formula can be corrected.
                CurveGraphForm.ShowMessageBoxAsError(this, string.Format("{0}\n{1}", LanguageResources.GetString("InvalidFormula"), ex.Message));
                return;
            }

            // 0 means the curve was generated, -1 an invalid formula, and every other value is
            // reported as a missing template.
            switch (result)
            {
                case 0:
                    DialogResult = DialogResult.OK;
                    Close();
                    break;
                case -1:
                    CurveGraphForm.ShowMessageBoxAsError(this, LanguageResources.GetString("InvalidFormula"));
                    break;
                default:
                    CurveGraphForm.ShowMessageBoxAsInfo(this, LanguageResources.GetString("TemplateIsNotSelected"));
                    break;
            }
        }

        private void mNewButton_Click(object sender, EventArgs e)
        {
            // The formula is replaced without reading the controls, so edits not yet saved are
            // dropped.
            SetFormula(NewFormula());
        }

        private void mOpenButton_Click(object sender, EventArgs e)
        {
            OpenFormula();
        }

        /// <summary>
        /// Asks for a formula file and loads it; true when one was loaded.
        /// </summary>
        private bool OpenFormula()
        {
            using (var dialog = new OpenFileDialog())
            {
                dialog.Filter = FormulaFilesFilter;
                dialog.Title = LanguageResources.GetString("Open");
                // The && short-circuits, so the file is opened only after the user confirms the
                // dialog with OK.
                return DialogResult.OK == dialog.ShowDialog(this) && OpenFormula(dialog.FileName);
            }
        }

        private bool OpenFormula(string path)
        {
            // The file is loaded into a new Formula, so a failed open leaves mFormula and the
            // controls unchanged.
            Formula formula = mDocument.NewFormula();
            formula.FileName = Path.GetFileName(path);
            formula.FileDirectory = Path.GetDirectoryName(path);
            if (0 != formula.Open())
            {
                return false;
            }
            formula.Modified = false;
            SetFormula(formula);
            return true;
        }

        private void mSaveButton_Click(object sender, EventArgs e)
        {
            // Save and Save As share this handler and are told apart by sender. Save asks for a
            // file only when the formula has never been saved; Save As always asks.
            SaveFormula(sender == mSaveAsButton || string.IsNullOrEmpty(mFormula.FileName));
        }

        private void SaveFormula(bool askForFile)
        {
            // Reading first means the file holds what the controls show, and an invalid expression
            // is never written.
            if (!ReadFormula())
            {
                return;
            }

            if (askForFile)
            {
                using (var dialog = new SaveFileDialog())
                {
                    dialog.Filter = FormulaFilesFilter;
                    dialog.Title = LanguageResources.GetString("Save");
                    dialog.FileName = string.IsNullOrEmpty(mFormula.FileName) ? mFormula.Name : mFormula.FileName;
                    if (DialogResult.OK != dialog.ShowDialog(this))
                    {
                        return;
                    }
                    // Name and folder are kept apart, as OpenFormula does, and change only after
                    // OK, so cancelling keeps the old location.
                    mFormula.FileName = Path.GetFileName(dialog.FileName);
                    mFormula.FileDirectory = Path.GetDirectoryName(dialog.FileName);
                }
            }

            // Save returns 0 on success; on failure Modified stays set and the star remains in the
            // title.
            if (0 != mFormula.Save())
            {
                CurveGraphForm.ShowMessageBoxAsError(this, LanguageResources.GetString("SavingFailed"));
                return;
            }
            mFormula.Modified = false;
            UpdateTitle();
        }

        private static string FormulaFilesFilter
        {
            // Filter text is made of description|pattern pairs: formula files as *.xml, then all
            // files.
            get { return string.Format("{0} (*.xml)|*.xml|{1} (*.*)|*.*", LanguageResources.GetString("FormulaFiles"), LanguageResources.GetString("AllFiles")); }
        }

        #endregion

        #region Language handling

        public void ChangeLanguage(System.Resources.ResourceManager rm)
        {
            mNameLabel.Text = rm.GetString("Formula");
            mExpressionLabel.Text = rm.GetString("Expression");
            mCharacteristicLabel.Text = rm.GetString("CurveCharacteristic");
            mTemplateLabel.Text = rm.GetString("Template");
            mCurveNameLabel.Text = rm.GetString("CurveName");
            mDMTCheckBox.Text = rm.GetString("DefiniteMinimumTime");
            mDMTxLabel.Text = rm.GetString("DMTx");
            mDMTyLabel.Text = rm.GetString("DMTy");
            mConstantsGrid.Columns[0].HeaderText = rm.GetString("Constant");
            mConstantsGrid.Columns[1].HeaderText = rm.GetString("Value");
            mNewButton.Text = rm.GetString("&New");
            mOpenButton.Text = rm.GetString("Open");
            mSaveButton.Text = rm.GetString("Save");
            mSaveAsButton.Text = rm.GetString("&FormulaSaveAs");
            mValidateButton.Text = rm.GetString("Validate");
            mGenerateButton.Text = rm.GetString("Generate");
            mCloseButton.Text = rm.GetString("Close");

            // Items.Clear resets the selection to -1, so the index is saved first and put back.
            // Math.Max turns -1 into 0.
            int characteristic = Math.Max(0, mCharacteristicComboBox.SelectedIndex);
            mCharacteristicComboBox.Items.Clear();
            mCharacteristicComboBox.Items.AddRange(new object[] { rm.GetString("SelectCharacteristic"), rm.GetString("Reset"), rm.GetString("Operate") });
            mCharacteristicComboBox.SelectedIndex = characteristic;

            // After FillTemplates refills the list, the earlier choice is selected again; null, or
            // an entry that is not a Template, is not restored.
            object template = mTemplateComboBox.SelectedItem;
            mDocument.FillTemplates(mTemplateComboBox);
            if (template is Template)
            {
                mTemplateComboBox.SelectedItem = template;
            }
        }

        #endregion

        #region Designer

        private Label mNameLabel;
        private TextBox mNameTextBox;
        private Label mExpressionLabel;
        private TextBox mExpressionTextBox;
        private DataGridView mConstantsGrid;
        private Label mCharacteristicLabel;
        private ComboBox mCharacteristicComboBox;
        private Label mTemplateLabel;
        private ComboBox mTemplateComboBox;
        private Label mCurveNameLabel;
        private TextBox mCurveNameTextBox;
        private CheckBox mDMTCheckBox;
        private Label mDMTxLabel;
        private NumericUpDown mDMTxUpDown;
        private Label mDMTyLabel;
        private NumericUpDown mDMTyUpDown;
        private Button mNewButton;
        private Button mOpenButton;
        private Button mSaveButton;
        private Button mSaveAsButton;
        private Button mValidateButton;
        private Button mGenerateButton;
        private Button mCloseButton;

        /// <summary>
        /// Sets position and size, adds the control to the parent and returns it, so each field is
        /// created and placed in one statement.
        /// </summary>
        private static T Place<T>(Control parent, T control, int x, int y, int width, int height) where T : Control
        {
            control.Location = new Point(x, y);
            control.Size = new Size(width, height);
            parent.Controls.Add(control);
            return control;
        }

        /// <summary>
        /// The constant name column is read-only, and rows cannot be added or deleted, so grid rows
        /// always come from mFormula.Constants. Save and Save As are both wired to
        /// mSaveButton_Click. The Close button's DialogResult closes the modal dialog without a
        /// handler, and Enter triggers Generate.
        /// </summary>
        private void InitializeComponent()
        {
            SuspendLayout();
            mNameLabel = Place(this, new Label(), 10, 13, 150, 18);
            mNameTextBox = Place(this, new TextBox(), 165, 10, 305, 20);
            mExpressionLabel = Place(this, new Label(), 10, 41, 150, 18);
            mExpressionTextBox = Place(this, new TextBox(), 165, 38, 305, 20);
            mConstantsGrid = Place(this, new DataGridView(), 165, 66, 305, 130);
            mConstantsGrid.Columns.Add("Constant", "Constant");
            mConstantsGrid.Columns.Add("Value", "Value");
            mConstantsGrid.Columns[0].ReadOnly = true;
            mConstantsGrid.AllowUserToAddRows = false;
            mConstantsGrid.AllowUserToDeleteRows = false;
            mConstantsGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            mConstantsGrid.CellValidating += mConstantsGrid_CellValidating;
            mCharacteristicLabel = Place(this, new Label(), 10, 207, 150, 18);
            mCharacteristicComboBox = Place(this, new ComboBox(), 165, 204, 305, 21);
            mCharacteristicComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            mTemplateLabel = Place(this, new Label(), 10, 235, 150, 18);
            mTemplateComboBox = Place(this, new ComboBox(), 165, 232, 305, 21);
            mTemplateComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            mCurveNameLabel = Place(this, new Label(), 10, 263, 150, 18);
            mCurveNameTextBox = Place(this, new TextBox(), 165, 260, 305, 20);
            mDMTCheckBox = Place(this, new CheckBox(), 10, 288, 165, 20);
            mDMTxLabel = Place(this, new Label(), 180, 291, 45, 18);
            mDMTxUpDown = Place(this, new NumericUpDown(), 225, 288, 85, 20);
            mDMTyLabel = Place(this, new Label(), 340, 291, 45, 18);
            mDMTyUpDown = Place(this, new NumericUpDown(), 385, 288, 85, 20);
            mDMTxUpDown.DecimalPlaces = mDMTyUpDown.DecimalPlaces = 3;
            mDMTxUpDown.Maximum = mDMTyUpDown.Maximum = 10000;
            mNewButton = Place(this, new Button(), 10, 323, 85, 23);
            mOpenButton = Place(this, new Button(), 100, 323, 85, 23);
            mSaveButton = Place(this, new Button(), 190, 323, 85, 23);
            mSaveAsButton = Place(this, new Button(), 280, 323, 85, 23);
            mValidateButton = Place(this, new Button(), 10, 353, 85, 23);
            mGenerateButton = Place(this, new Button(), 100, 353, 85, 23);
            mCloseButton = Place(this, new Button(), 385, 353, 85, 23);
            mNewButton.Click += mNewButton_Click;
            mOpenButton.Click += mOpenButton_Click;
            mSaveButton.Click += mSaveButton_Click;
            mSaveAsButton.Click += mSaveButton_Click;
            mValidateButton.Click += mValidateButton_Click;
            mGenerateButton.Click += mGenerateButton_Click;
            mCloseButton.DialogResult = DialogResult.Cancel;

            AcceptButton = mGenerateButton;
            CancelButton = mCloseButton;
            ClientSize = new Size(480, 386);
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "CurveFormulaForm";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ResumeLayout(false);
        }

        #endregion
    }
}
