using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace EDGE.CustomForms.Controls
{
    /// <summary>
    /// Class to create the navigation control
    /// </summary>
    public class NavigationControl : UserControl
    {
        /// <summary>
        /// The right button is enabled only while the current position is below this value.
        /// </summary>
        private int _pageTotal = 0;

        private System.ComponentModel.IContainer components = null;
        private Infragistics.Win.Misc.UltraButton _leftUltraButton;
        private Infragistics.Win.Misc.UltraButton _rightUltraButton;

        #region EVENTS
        /// <summary>
        /// Eventhandler definition when the page changes
        /// </summary>
        public event EventHandler<PageChangeEventArgs> PageChange;
        #endregion

        #region EVENT_ARGS
        /// <summary>
        /// Event Arguments for the page change.
        /// </summary>
        public class PageChangeEventArgs : EventArgs
        {
            private int _pageNumber = 1;
            /// <summary>
            /// cTor
            /// </summary>
            /// <param name="pageNumber">new page number</param>
            public PageChangeEventArgs(int pageNumber)
            {
                _pageNumber = pageNumber;
            }
            /// <summary>
            /// PageNumber to display
            /// </summary>
            public int PageNumber
            {
                get { return _pageNumber; }
            }
        }
        #endregion

        /// <summary>
        /// Current position in the pages
        /// </summary>
        private int _currentPos = 1;
        /// <summary>
        /// Basic cTor
        /// </summary>
        public NavigationControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Get/Set the number of pages
        /// </summary>
        public int PageTotal
        {
            get { return _pageTotal; }
            set
            {
                // Setting the total always returns to page 1 and relabels the buttons, but raises
                // no PageChange.
                _pageTotal = value;
                Reset();
            }
        }

        /// <summary>
        /// Reset the NavigationControl to original settings
        /// </summary>
        public void Reset()
        {
            // Positions are one-based, and Reset relabels the buttons without raising PageChange.
            _currentPos = 1;
            UpdateButtonsText();
        }

        /// <summary>
        /// Update the Previous and Next buttons, Raise PageChange
        /// </summary>
        private void UpdateButtons()
        {
            // Labels are updated before PageChange is raised, so handlers see buttons that match
            // the new position.
            UpdateButtonsText();
            if (PageChange != null)
                PageChange(this, new PageChangeEventArgs(_currentPos));
        }

        /// <summary>
        /// Update the text for the Left and Right buttons
        /// </summary>
        private void UpdateButtonsText()
        {
            // Each label counts the pages on that side; for example, page 3 of 5 gives "<(2)" and
            // "(2)>".
            _leftUltraButton.Enabled = _currentPos > 1;
            _leftUltraButton.Text = String.Format("<({0})", _currentPos - 1);
            _rightUltraButton.Enabled = _currentPos < _pageTotal;
            _rightUltraButton.Text = String.Format("({0})>", _pageTotal - _currentPos);
        }

        /// <summary>
        /// Event handler for the Left button
        /// </summary>
        /// <param name="sender">object sender</param>
        /// <param name="e">event args</param>
        private void LeftUltraButton_Click(object sender, EventArgs e)
        {
            // The left button is disabled on page 1, so a click always lands on page 1 or later.
            _currentPos--;
            UpdateButtons();
        }

        /// <summary>
        /// Event handler for the Right button
        /// </summary>
        /// <param name="sender">Object sender</param>
        /// <param name="e">Event Args</param>
        private void _rightUltraButton_Click(object sender, EventArgs e)
        {
            // The right button is disabled on the last page, so a click never moves past
            // PageTotal.
            _currentPos++;
            UpdateButtons();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this._leftUltraButton = new Infragistics.Win.Misc.UltraButton();
            this._rightUltraButton = new Infragistics.Win.Misc.UltraButton();
            this.SuspendLayout();
            // 
            // _leftUltraButton
            // 
            this._leftUltraButton.Location = new System.Drawing.Point(3, 4);
            this._leftUltraButton.Name = "_leftUltraButton";
            this._leftUltraButton.Size = new System.Drawing.Size(75, 24);
            this._leftUltraButton.TabIndex = 9;
            this._leftUltraButton.Text = "<";
            this._leftUltraButton.Click += new System.EventHandler(this.LeftUltraButton_Click);
            // 
            // _rightUltraButton
            // 
            this._rightUltraButton.Location = new System.Drawing.Point(84, 3);
            this._rightUltraButton.Name = "_rightUltraButton";
            this._rightUltraButton.Size = new System.Drawing.Size(75, 24);
            this._rightUltraButton.TabIndex = 10;
            this._rightUltraButton.Text = ">";
            this._rightUltraButton.Click += new System.EventHandler(this._rightUltraButton_Click);
            // 
            // NavigationControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this._rightUltraButton);
            this.Controls.Add(this._leftUltraButton);
            this.Name = "NavigationControl";
            this.Size = new System.Drawing.Size(171, 33);
            this.ResumeLayout(false);
        }
    }
}
