/*
 * Shows one curve, mCurve, and keeps it in step with the document in both directions. Document
 * events (SelectionChange, and CurveUpdate for the curve shown) call ShowCurve, which refills
 * every control while mUpdating is set. User edits go the other way: points edited or deleted in
 * the grid and template changes both end in CurveChanged, which rebuilds the product view,
 * interpolates, marks the curve modified and notifies the document and the header. Colour and show
 * boxes call the document directly. mCurve is null when nothing is selected, and every handler
 * that changes the curve then does nothing.
 */
namespace Studio.Tools.CCT.View.InfoView
{
    using System;
    using System.Drawing;
    using System.Globalization;
    using System.Windows.Forms;
    using Studio.Tools.CCT.Data;
    using Studio.Tools.CCT.Interface;
    using Studio.Tools.CCT.View.Abstract;
    using Studio.Tools.CCT.View.GraphView;
    using UserCurveTool.Languages;
    using WinFormsUI.Docking;

    /// <summary>
    /// Docked pane with the details of the document's selected curve: its points in a table
    /// (editable for a hand-made curve), its template, colour and what the graph shows of it.
    /// </summary>
    public class CurveInfoForm : HeaderedForm, IView
    {
        private CurveDocument mDocument;
        private Curve mCurve;
        /// <summary>
        /// Set while the controls are filled from the curve, so their change events do not write
        /// back.
        /// </summary>
        private bool mUpdating;

        public CurveInfoForm(CurveDocument document, CurveGraphForm graphForm)
        {
            mDocument = document;
            InitializeComponent();

            mDocument.SelectionChange += mDocument_SelectionChange;
            mDocument.CurveUpdate += mDocument_CurveUpdate;
            // A double-click on a graph point brings this pane up and moves to that point's row.
            graphForm.CurvePointDoubleClicked += graphForm_CurvePointDoubleClicked;

            // Fills the template list before ShowCurve, so SelectTemplateInCombo can find the
            // curve's template in it.
            ChangeLanguage(LanguageResources.Manager);
            ShowCurve(mDocument.CurrentSelection);
        }

        protected override string FormName
        {
            get { return LanguageResources.GetString("CurveDetails"); }
        }

        #region Document events

        private void mDocument_SelectionChange(object sender, CurveSelectionEventArgs e)
        {
            ShowCurve(e.SelectedCurve);
        }

        private void mDocument_CurveUpdate(object sender, CurveUpdateEventArgs e)
        {
            // Reference comparison: updates to other curves leave the pane as it is.
            if (e.UpdateCurve == mCurve)
            {
                ShowCurve(mCurve);
            }
        }

        /// <summary>
        /// Shows the pane and selects the double-clicked point's row; a point of the product view
        /// only brings up its curve.
        /// </summary>
        private void graphForm_CurvePointDoubleClicked(object sender, CurvePointDoubleClickedEventArgs e)
        {
            var graphForm = sender as CurveGraphForm;
            // DockPanel is null when the graph form is not docked; the pane is then not shown.
            if (null != graphForm && null != graphForm.DockPanel)
            {
                Show(graphForm.DockPanel);
                Activate();
            }
            // Rows were added in Points order by ShowCurve, so PointIdx addresses a row directly.
            // An editable grid also counts its new-entry row.
            if (e.CurveClicked == mCurve && e.PointIdx < mPointsGrid.Rows.Count)
            {
                mPointsGrid.CurrentCell = mPointsGrid.Rows[e.PointIdx].Cells[0];
            }
        }

        #endregion

        #region Showing the curve

        /// <summary>
        /// Fills the controls from the curve. Points and template can be changed only on a curve
        /// made by hand; a loaded, generated or extracted curve keeps those of its source.
        /// </summary>
        private void ShowCurve(Curve curve)
        {
            // Set before Rows.Clear: clearing raises RowsRemoved, which calls
            // mPointsGrid_PointsChanged, and without the flag that would empty the curve's points.
            // It also mutes the template and checkbox handlers while they are set.
            mUpdating = true;
            mCurve = curve;

            mPointsGrid.Rows.Clear();
            bool isCurve = null != curve;
            bool isEditable = isCurve && Curve.CurveCreationMethod.ByHand == curve.CreationMethod;
            if (isCurve)
            {
                foreach (CurvePoint point in curve.Points)
                {
                    mPointsGrid.Rows.Add(point.X, point.Y);
                }
                // With no curve the button keeps the last colour but is disabled below.
                mColorButton.BackColor = curve.Color;
            }
            mPointsGrid.ReadOnly = !isEditable;
            mPointsGrid.AllowUserToAddRows = isEditable;
            mPointsGrid.AllowUserToDeleteRows = isEditable;
            mTemplateComboBox.Enabled = isEditable;
            mColorButton.Enabled = isCurve;
            mShowPointsCheckBox.Enabled = isCurve;
            // For a curve, enabling the two view boxes is left to EnableShowViewButtons.
            if (!isCurve)
            {
                DisableShowViewButtons();
            }
            SelectTemplateInCombo();
            updateVisibilityAndStateViewCheckboxes();

            // Cleared before the header update, since filling is finished at this point.
            mUpdating = false;
            UpdateWindowHeader(curve);
        }

        private void SelectTemplateInCombo()
        {
            int index = 0;
            if (null != mCurve && null != mCurve.Template)
            {
                // IndexOf gives -1 when the template is not in the list, and the first entry is
                // then shown instead.
                index = Math.Max(0, mTemplateComboBox.Items.IndexOf(mCurve.Template));
            }
            mTemplateComboBox.SelectedIndex = index;
        }

        /// <summary>
        /// Sets the show boxes from the curve's flags.
        /// </summary>
        public void updateVisibilityAndStateViewCheckboxes()
        {
            // The old flag is restored rather than cleared, so this works both inside ShowCurve
            // and alone. Called alone, setting Checked would otherwise raise CheckedChanged and
            // write the same flags back to the document.
            bool updating = mUpdating;
            mUpdating = true;
            mShowPointsCheckBox.Checked = null != mCurve && mCurve.ShowPoints;
            mShowViewCheckBox.Checked = null != mCurve && mCurve.ShowView;
            // The product view is the curve's ShadowCurve; the box is unchecked when there is
            // none.
            mShowProductViewCheckBox.Checked = null != mCurve && null != mCurve.ShadowCurve && mCurve.ShadowCurve.ShowView;
            mUpdating = updating;
        }

        /// <summary>
        /// The curve's row is checked, so what the graph shows of it can be chosen.
        /// </summary>
        public void EnableShowViewButtons()
        {
            mShowViewCheckBox.Enabled = null != mCurve;
            mShowProductViewCheckBox.Enabled = null != mCurve && null != mCurve.ShadowCurve;
            updateVisibilityAndStateViewCheckboxes();
        }

        public void DisableShowViewButtons()
        {
            mShowViewCheckBox.Enabled = false;
            mShowProductViewCheckBox.Enabled = false;
        }

        #endregion

        #region Changing the curve

        private void mPointsGrid_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            string text = Convert.ToString(e.FormattedValue);
            double value;
            // An empty cell is let through and later left out of the points. A read-only grid
            // never blocks leaving a cell.
            if (!mPointsGrid.ReadOnly && text.Length > 0 && !double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out value))
            {
                mPointsGrid.Rows[e.RowIndex].ErrorText = LanguageResources.GetString("ValueIsNotANumber");
                e.Cancel = true;
            }
            else
            {
                mPointsGrid.Rows[e.RowIndex].ErrorText = string.Empty;
            }
        }

        private void mPointsGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Mono parses an edit by the type of the value held, before validating it, so an edited
            // number comes here when its text is empty, which takes its point out, or is no number.
            if (!mPointsGrid.IsCurrentCellInEditMode)
            {
                return;
            }
            // An emptied cell: the edit is dropped, the value set to null and the points rebuilt,
            // so clearing one value of three rows leaves two points.
            if (0 == Convert.ToString(mPointsGrid.CurrentCell.EditedFormattedValue).Length)
            {
                mPointsGrid.CancelEdit();
                mPointsGrid.CurrentCell.Value = null;
                mPointsGrid_PointsChanged(sender, e);
            }
            else
            {
                // Any other text is no number; the row is marked with the error.
                mPointsGrid.Rows[e.RowIndex].ErrorText = LanguageResources.GetString("ValueIsNotANumber");
            }
        }

        private void mPointsGrid_PointsChanged(object sender, EventArgs e)
        {
            // The ReadOnly check limits writes to hand-made curves, as set by ShowCurve.
            if (mUpdating || null == mCurve || mPointsGrid.ReadOnly)
            {
                return;
            }

            // Rows with both values make the points, numbered in table order and then sorted by Q.
            // Their values are held as numbers, as loaded ones are, so they outlive a language change.
            mCurve.Points.Clear();
            foreach (DataGridViewRow row in mPointsGrid.Rows)
            {
                double x, y;
                if (!row.IsNewRow
                    && double.TryParse(Convert.ToString(row.Cells[0].Value), NumberStyles.Float, CultureInfo.CurrentCulture, out x)
                    && double.TryParse(Convert.ToString(row.Cells[1].Value), NumberStyles.Float, CultureInfo.CurrentCulture, out y))
                {
                    // Written back as doubles, so a value typed as text is held as a number like
                    // the loaded ones.
                    row.Cells[0].Value = x;
                    row.Cells[1].Value = y;
                    // The index is the count before adding, so only valid rows are numbered,
                    // without gaps. For example, rows (5,1), (empty), (2,3) give points (5,1,0)
                    // and (2,3,1) before sorting.
                    mCurve.Points.Add(new CurvePoint(x, y, mCurve.Points.Count));
                }
            }
            mCurve.Points.Sort();
            CurveChanged();
        }

        private void mTemplateComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (mUpdating || null == mCurve)
            {
                return;
            }

            // An entry that is not a Template yields null and removes the curve's template.
            // Otherwise the document sets the template by its name.
            var template = mTemplateComboBox.SelectedItem as Template;
            if (null == template)
            {
                mCurve.Template = null;
            }
            else
            {
                mDocument.SetCurveTemplate(mCurve, template.Name);
            }
            CurveChanged();
        }

        /// <summary>
        /// Rebuilds the product view from the new points or template, and redraws the curve.
        /// </summary>
        private void CurveChanged()
        {
            mDocument.CopyCurvePointsToShadow(mCurve);
            mDocument.Interpolate(mCurve);
            // Set before the notifications, so the header raised below shows the star of a
            // modified element.
            mCurve.Modified = true;
            mDocument.ModifiedCurve(mCurve);
            RaiseDataChanged(mCurve, eDataModificationMode.eUpdateHeader);
        }

        private void mColorButton_Click(object sender, EventArgs e)
        {
            if (null == mCurve)
            {
                return;
            }

            using (var dialog = new ColorDialog())
            {
                dialog.Color = mCurve.Color;
                if (DialogResult.OK == dialog.ShowDialog(this))
                {
                    // A cancelled dialog changes nothing. On OK the curve, the button and the
                    // document are updated in that order.
                    mCurve.Color = dialog.Color;
                    mColorButton.BackColor = dialog.Color;
                    mDocument.ChangeCurveColor(mCurve);
                }
            }
        }

        private void mShowPointsCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            if (mUpdating || null == mCurve)
            {
                return;
            }

            mDocument.ShowCurvePoints(mCurve, mShowPointsCheckBox.Checked);
            // One box drives both the curve and its product view.
            mDocument.ShowCurvePoints(mCurve.ShadowCurve, mShowPointsCheckBox.Checked);
        }

        private void mShowViewCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            if (mUpdating || null == mCurve)
            {
                return;
            }

            // Both view boxes share this handler and are told apart by sender.
            if (sender == mShowViewCheckBox)
            {
                mDocument.ShowView(mCurve, mShowViewCheckBox.Checked);
            }
            else
            {
                mDocument.ShowView(mCurve.ShadowCurve, mShowProductViewCheckBox.Checked);
            }
        }

        #endregion

        #region Language handling

        public void ChangeLanguage(System.Resources.ResourceManager rm)
        {
            mTemplateLabel.Text = rm.GetString("Template");
            mColorButton.Text = rm.GetString("CurveColor");
            mShowPointsCheckBox.Text = rm.GetString("ShowPoints");
            mShowViewCheckBox.Text = rm.GetString("ShowView");
            mShowProductViewCheckBox.Text = rm.GetString("ShowProductView");
            mPointsGrid.Columns[0].HeaderText = rm.GetString("GridViewPointsQColumn");
            mPointsGrid.Columns[1].HeaderText = rm.GetString("GridViewPointsTColumn");
            // Repaints so the new column headers show at once.
            mPointsGrid.Invalidate();

            // Template names follow the language, so the list is filled again.
            bool updating = mUpdating;
            // Setting the flag keeps the refill and reselection from reaching
            // mTemplateComboBox_SelectedIndexChanged, which would write a template back to the
            // curve and mark it changed.
            mUpdating = true;
            mDocument.FillTemplates(mTemplateComboBox);
            SelectTemplateInCombo();
            mUpdating = updating;
            // The header text depends on the language, so it is rebuilt as well.
            UpdateWindowHeader(mCurve);
        }

        #endregion

        #region Designer

        private Panel mTopPanel;
        private Label mTemplateLabel;
        private ComboBox mTemplateComboBox;
        private Button mColorButton;
        private CheckBox mShowPointsCheckBox;
        private CheckBox mShowViewCheckBox;
        private CheckBox mShowProductViewCheckBox;
        private DataGridView mPointsGrid;

        /// <summary>
        /// Editing a cell (CellEndEdit) and deleting rows (RowsRemoved) both rebuild the points
        /// through mPointsGrid_PointsChanged. The product view box shares the view box handler. The
        /// grid is added before the top panel, so the Top-docked panel is laid out first and the
        /// Fill-docked grid takes the space below it.
        /// </summary>
        private void InitializeComponent()
        {
            mTopPanel = new Panel();
            mTemplateLabel = new Label();
            mTemplateComboBox = new ComboBox();
            mColorButton = new Button();
            mShowPointsCheckBox = new CheckBox();
            mShowViewCheckBox = new CheckBox();
            mShowProductViewCheckBox = new CheckBox();
            mPointsGrid = new DataGridView();
            mTopPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)mPointsGrid).BeginInit();
            SuspendLayout();

            mTemplateLabel.Location = new Point(6, 9);
            mTemplateLabel.Size = new Size(80, 18);
            mTemplateComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            mTemplateComboBox.Location = new Point(90, 6);
            mTemplateComboBox.Size = new Size(300, 21);
            mTemplateComboBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            mTemplateComboBox.SelectedIndexChanged += mTemplateComboBox_SelectedIndexChanged;
            mColorButton.Location = new Point(6, 34);
            mColorButton.Size = new Size(120, 23);
            mColorButton.Click += mColorButton_Click;
            mShowPointsCheckBox.Location = new Point(6, 62);
            mShowPointsCheckBox.Size = new Size(120, 20);
            mShowPointsCheckBox.CheckedChanged += mShowPointsCheckBox_CheckedChanged;
            mShowViewCheckBox.Location = new Point(130, 62);
            mShowViewCheckBox.Size = new Size(120, 20);
            mShowViewCheckBox.CheckedChanged += mShowViewCheckBox_CheckedChanged;
            mShowProductViewCheckBox.Location = new Point(254, 62);
            mShowProductViewCheckBox.Size = new Size(150, 20);
            mShowProductViewCheckBox.CheckedChanged += mShowViewCheckBox_CheckedChanged;
            mTopPanel.Controls.AddRange(new Control[] { mTemplateLabel, mTemplateComboBox, mColorButton, mShowPointsCheckBox, mShowViewCheckBox, mShowProductViewCheckBox });
            mTopPanel.Dock = DockStyle.Top;
            mTopPanel.Size = new Size(400, 88);

            mPointsGrid.Columns.Add("Q", "Q");
            mPointsGrid.Columns.Add("T", "T");
            mPointsGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            mPointsGrid.Dock = DockStyle.Fill;
            mPointsGrid.CellValidating += mPointsGrid_CellValidating;
            mPointsGrid.CellEndEdit += mPointsGrid_PointsChanged;
            mPointsGrid.DataError += mPointsGrid_DataError;
            mPointsGrid.RowsRemoved += mPointsGrid_PointsChanged;

            ClientSize = new Size(400, 463);
            Controls.Add(mPointsGrid);
            Controls.Add(mTopPanel);
            DockAreas = DockAreas.DockLeft | DockAreas.DockRight | DockAreas.Float;
            Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            Name = "CurveInfoForm";
            ShowHint = DockState.DockLeft;
            ShowInTaskbar = false;
            mTopPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)mPointsGrid).EndInit();
            ResumeLayout(false);
        }

        #endregion
    }
}
