namespace Studio.Tools.CCT.View
{
    partial class AboutDialog
    {
        private System.ComponentModel.IContainer components = null;

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutDialog));
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mProductNameLabel = new System.Windows.Forms.Label();
            this.mVersionValue = new System.Windows.Forms.Label();
            this.mCopyrightLabel = new System.Windows.Forms.Label();
            this.mCompanyNameLabel = new System.Windows.Forms.Label();
            this.mDescriptionLabel = new System.Windows.Forms.Label();
            this.mCopyrightWarningLabel = new System.Windows.Forms.Label();
            this.mProductNameTitleLabel = new System.Windows.Forms.Label();
            this.mOkButton = new System.Windows.Forms.Button();
            this.mFlowLayoytPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mBuildValue = new System.Windows.Forms.Label();
            this.mVersionLabel = new System.Windows.Forms.Label();
            this.mBuildLabel = new System.Windows.Forms.Label();
            this.mTableLayoutPanel.SuspendLayout();
            this.mFlowLayoytPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.BackColor = System.Drawing.Color.Transparent;
            this.mTableLayoutPanel.ColumnCount = 4;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 108F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanel.Controls.Add(this.mProductNameLabel, 1, 3);
            this.mTableLayoutPanel.Controls.Add(this.mVersionValue, 2, 5);
            this.mTableLayoutPanel.Controls.Add(this.mCopyrightLabel, 1, 8);
            this.mTableLayoutPanel.Controls.Add(this.mCompanyNameLabel, 1, 10);
            this.mTableLayoutPanel.Controls.Add(this.mDescriptionLabel, 1, 11);
            this.mTableLayoutPanel.Controls.Add(this.mCopyrightWarningLabel, 0, 12);
            this.mTableLayoutPanel.Controls.Add(this.mProductNameTitleLabel, 1, 1);
            this.mTableLayoutPanel.Controls.Add(this.mBuildValue, 2, 6);
            this.mTableLayoutPanel.Controls.Add(this.mVersionLabel, 1, 5);
            this.mTableLayoutPanel.Controls.Add(this.mBuildLabel, 1, 6);
            this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mTableLayoutPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 14;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 70F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mTableLayoutPanel.Size = new System.Drawing.Size(535, 305);
            this.mTableLayoutPanel.TabIndex = 0;
            // 
            // mProductNameLabel
            // 
            this.mProductNameLabel.AutoSize = true;
            this.mTableLayoutPanel.SetColumnSpan(this.mProductNameLabel, 3);
            this.mProductNameLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mProductNameLabel.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mProductNameLabel.Location = new System.Drawing.Point(108, 95);
            this.mProductNameLabel.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.mProductNameLabel.MaximumSize = new System.Drawing.Size(0, 20);
            this.mProductNameLabel.Name = "mProductNameLabel";
            this.mProductNameLabel.Size = new System.Drawing.Size(424, 17);
            this.mProductNameLabel.TabIndex = 19;
            this.mProductNameLabel.Text = "Product Name";
            this.mProductNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mProductNameLabel.UseMnemonic = false;
            // 
            // mVersionValue
            // 
            this.mTableLayoutPanel.SetColumnSpan(this.mVersionValue, 2);
            this.mVersionValue.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mVersionValue.Location = new System.Drawing.Point(231, 120);
            this.mVersionValue.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.mVersionValue.MaximumSize = new System.Drawing.Size(0, 17);
            this.mVersionValue.Name = "mVersionValue";
            this.mVersionValue.Size = new System.Drawing.Size(301, 17);
            this.mVersionValue.TabIndex = 0;
            this.mVersionValue.Text = "Version";
            this.mVersionValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mVersionValue.UseMnemonic = false;
            // 
            // mCopyrightLabel
            // 
            this.mTableLayoutPanel.SetColumnSpan(this.mCopyrightLabel, 3);
            this.mCopyrightLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCopyrightLabel.Location = new System.Drawing.Point(108, 154);
            this.mCopyrightLabel.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.mCopyrightLabel.MaximumSize = new System.Drawing.Size(0, 17);
            this.mCopyrightLabel.Name = "mCopyrightLabel";
            this.mCopyrightLabel.Size = new System.Drawing.Size(424, 17);
            this.mCopyrightLabel.TabIndex = 21;
            this.mCopyrightLabel.Text = "Copyright";
            this.mCopyrightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mCopyrightLabel.UseMnemonic = false;
            // 
            // mCompanyNameLabel
            // 
            this.mTableLayoutPanel.SetColumnSpan(this.mCompanyNameLabel, 3);
            this.mCompanyNameLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCompanyNameLabel.Location = new System.Drawing.Point(108, 175);
            this.mCompanyNameLabel.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.mCompanyNameLabel.MaximumSize = new System.Drawing.Size(0, 17);
            this.mCompanyNameLabel.Name = "mCompanyNameLabel";
            this.mCompanyNameLabel.Size = new System.Drawing.Size(424, 17);
            this.mCompanyNameLabel.TabIndex = 22;
            this.mCompanyNameLabel.Text = "Company Name";
            this.mCompanyNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mCompanyNameLabel.UseMnemonic = false;
            // 
            // mDescriptionLabel
            // 
            this.mTableLayoutPanel.SetColumnSpan(this.mDescriptionLabel, 3);
            this.mDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDescriptionLabel.Location = new System.Drawing.Point(108, 203);
            this.mDescriptionLabel.Margin = new System.Windows.Forms.Padding(0, 3, 10, 3);
            this.mDescriptionLabel.Name = "mDescriptionLabel";
            this.mDescriptionLabel.Size = new System.Drawing.Size(417, 52);
            this.mDescriptionLabel.TabIndex = 23;
            // 
            // mCopyrightWarningLabel
            // 
            this.mCopyrightWarningLabel.AutoSize = true;
            this.mTableLayoutPanel.SetColumnSpan(this.mCopyrightWarningLabel, 4);
            this.mCopyrightWarningLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCopyrightWarningLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mCopyrightWarningLabel.ForeColor = System.Drawing.Color.Maroon;
            this.mCopyrightWarningLabel.Location = new System.Drawing.Point(0, 258);
            this.mCopyrightWarningLabel.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.mCopyrightWarningLabel.Name = "mCopyrightWarningLabel";
            this.mCopyrightWarningLabel.Padding = new System.Windows.Forms.Padding(20, 0, 20, 0);
            this.mCopyrightWarningLabel.Size = new System.Drawing.Size(532, 39);
            this.mCopyrightWarningLabel.TabIndex = 25;
            this.mCopyrightWarningLabel.Text = resources.GetString("mCopyrightWarningLabel.Text");
            // 
            // mProductNameTitleLabel
            // 
            this.mProductNameTitleLabel.AutoSize = true;
            this.mTableLayoutPanel.SetColumnSpan(this.mProductNameTitleLabel, 3);
            this.mProductNameTitleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mProductNameTitleLabel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mProductNameTitleLabel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(18)))), ((int)(((byte)(47)))));
            this.mProductNameTitleLabel.Location = new System.Drawing.Point(111, 10);
            this.mProductNameTitleLabel.Name = "mProductNameTitleLabel";
            this.mProductNameTitleLabel.Size = new System.Drawing.Size(1, 25);
            this.mProductNameTitleLabel.TabIndex = 26;
            this.mProductNameTitleLabel.Text = "label1";
            this.mProductNameTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mOkButton
            // 
            this.mOkButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.mOkButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.mOkButton.Location = new System.Drawing.Point(457, 3);
            this.mOkButton.Name = "mOkButton";
            this.mOkButton.Size = new System.Drawing.Size(75, 23);
            this.mOkButton.TabIndex = 24;
            this.mOkButton.Text = "OK";
            this.mOkButton.UseVisualStyleBackColor = true;
            // 
            // mFlowLayoytPanel
            // 
            this.mFlowLayoytPanel.AutoSize = true;
            this.mFlowLayoytPanel.BackColor = System.Drawing.SystemColors.Control;
            this.mFlowLayoytPanel.Controls.Add(this.mOkButton);
            this.mFlowLayoytPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mFlowLayoytPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.mFlowLayoytPanel.Location = new System.Drawing.Point(0, 305);
            this.mFlowLayoytPanel.Name = "mFlowLayoytPanel";
            this.mFlowLayoytPanel.Size = new System.Drawing.Size(535, 29);
            this.mFlowLayoytPanel.TabIndex = 26;
            // 
            // mBuildValue
            // 
            this.mBuildValue.AutoSize = true;
            this.mTableLayoutPanel.SetColumnSpan(this.mBuildValue, 2);
            this.mBuildValue.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mBuildValue.Location = new System.Drawing.Point(231, 137);
            this.mBuildValue.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.mBuildValue.Name = "mBuildValue";
            this.mBuildValue.Size = new System.Drawing.Size(301, 13);
            this.mBuildValue.TabIndex = 27;
            this.mBuildValue.Text = "mBuildLabel";
            this.mBuildValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mVersionLabel
            // 
            this.mVersionLabel.AutoSize = true;
            this.mVersionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mVersionLabel.Location = new System.Drawing.Point(111, 120);
            this.mVersionLabel.Name = "mVersionLabel";
            this.mVersionLabel.Size = new System.Drawing.Size(117, 17);
            this.mVersionLabel.TabIndex = 28;
            this.mVersionLabel.Text = "Version <to translate>";
            this.mVersionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mBuildLabel
            // 
            this.mBuildLabel.AutoSize = true;
            this.mBuildLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mBuildLabel.Location = new System.Drawing.Point(111, 137);
            this.mBuildLabel.Name = "mBuildLabel";
            this.mBuildLabel.Size = new System.Drawing.Size(117, 13);
            this.mBuildLabel.TabIndex = 29;
            this.mBuildLabel.Text = "Build <to translate>";
            this.mBuildLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // AboutDialog
            // 
            this.AcceptButton = this.mOkButton;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.BackgroundImage = global::Studio.Tools.CCT.Properties.Resources.cctSplash;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.CancelButton = this.mOkButton;
            this.ClientSize = new System.Drawing.Size(535, 334);
            this.Controls.Add(this.mTableLayoutPanel);
            this.Controls.Add(this.mFlowLayoytPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AboutDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "About";
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            this.mFlowLayoytPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.TableLayoutPanel mTableLayoutPanel;
        private System.Windows.Forms.Label mProductNameLabel;
        private System.Windows.Forms.Label mVersionValue;
        private System.Windows.Forms.Label mCopyrightLabel;
        private System.Windows.Forms.Label mCompanyNameLabel;
        private System.Windows.Forms.Label mDescriptionLabel;
        private System.Windows.Forms.Label mCopyrightWarningLabel;
        private System.Windows.Forms.Button mOkButton;
        private System.Windows.Forms.FlowLayoutPanel mFlowLayoytPanel;
        private System.Windows.Forms.Label mProductNameTitleLabel;
        private System.Windows.Forms.Label mBuildValue;
        private System.Windows.Forms.Label mVersionLabel;
        private System.Windows.Forms.Label mBuildLabel;
    }
}
