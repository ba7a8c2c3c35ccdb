namespace EDGE.CustomForms.Forms
{
    public partial class DataSectionForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.CheckedListBox _columnCheckedListBox;
        private System.Windows.Forms.ComboBox _sectionComboBox;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Button _removeButton;
        private System.Windows.Forms.Button _saveButton;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox _displayNameTextBox;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this._columnCheckedListBox = new System.Windows.Forms.CheckedListBox();
            this._sectionComboBox = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.button1 = new System.Windows.Forms.Button();
            this._removeButton = new System.Windows.Forms.Button();
            this._saveButton = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this._displayNameTextBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // _columnCheckedListBox
            // 
            this._columnCheckedListBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this._columnCheckedListBox.CheckOnClick = true;
            this._columnCheckedListBox.FormattingEnabled = true;
            this._columnCheckedListBox.Location = new System.Drawing.Point(12, 78);
            this._columnCheckedListBox.Name = "_columnCheckedListBox";
            this._columnCheckedListBox.Size = new System.Drawing.Size(389, 244);
            this._columnCheckedListBox.TabIndex = 6;
            // 
            // _sectionComboBox
            // 
            this._sectionComboBox.FormattingEnabled = true;
            this._sectionComboBox.Location = new System.Drawing.Point(88, 12);
            this._sectionComboBox.Name = "_sectionComboBox";
            this._sectionComboBox.Size = new System.Drawing.Size(310, 21);
            this._sectionComboBox.TabIndex = 5;
            this._sectionComboBox.SelectedIndexChanged += new System.EventHandler(this.SectionComboBoxSelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(10, 15);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(43, 13);
            this.label1.TabIndex = 7;
            this.label1.Text = "Section";
            // 
            // button1
            // 
            this.button1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.button1.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.button1.Location = new System.Drawing.Point(326, 338);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(75, 23);
            this.button1.TabIndex = 14;
            this.button1.Text = "Cancel";
            this.button1.UseVisualStyleBackColor = true;
            // 
            // _removeButton
            // 
            this._removeButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._removeButton.DialogResult = System.Windows.Forms.DialogResult.Abort;
            this._removeButton.Location = new System.Drawing.Point(245, 338);
            this._removeButton.Name = "_removeButton";
            this._removeButton.Size = new System.Drawing.Size(75, 23);
            this._removeButton.TabIndex = 13;
            this._removeButton.Text = "Remove";
            this._removeButton.UseVisualStyleBackColor = true;
            this._removeButton.Visible = false;
            // 
            // _saveButton
            // 
            this._saveButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._saveButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._saveButton.Location = new System.Drawing.Point(164, 338);
            this._saveButton.Name = "_saveButton";
            this._saveButton.Size = new System.Drawing.Size(75, 23);
            this._saveButton.TabIndex = 12;
            this._saveButton.Text = "Save";
            this._saveButton.UseVisualStyleBackColor = true;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(10, 42);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(72, 13);
            this.label2.TabIndex = 15;
            this.label2.Text = "Display Name";
            // 
            // _displayNameTextBox
            // 
            this._displayNameTextBox.Location = new System.Drawing.Point(88, 39);
            this._displayNameTextBox.Name = "_displayNameTextBox";
            this._displayNameTextBox.Size = new System.Drawing.Size(310, 20);
            this._displayNameTextBox.TabIndex = 16;
            // 
            // DataSectionForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(410, 373);
            this.Controls.Add(this._displayNameTextBox);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.button1);
            this.Controls.Add(this._removeButton);
            this.Controls.Add(this._saveButton);
            this.Controls.Add(this.label1);
            this.Controls.Add(this._columnCheckedListBox);
            this.Controls.Add(this._sectionComboBox);
            this.Name = "DataSectionForm";
            this.ShowIcon = false;
            this.Text = "Data Section";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
