/*
 * Builds a vertical panel of side-by-side text entry controls, one per parameter code, and binds
 * them to rows of one data section table. Setup creates the controls either from reference rows
 * that match a context key or from a supplied list of codes, and keys each control by its code.
 * DisplayData then loads the rows that belong to one parent record into the matching controls.
 * When a user types into a control that has no row yet, the event handler creates that row under
 * the same parent key, so DisplayData must run before editing for the new row to get its key.
 */
namespace EDGE.CustomForms.Controls
{
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.Windows.Forms;
    using SyreRa.EDGE;

    /// <summary>
    /// Panel of parameter entry controls bound to rows of a data section.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Suppression okay because it's an app")]
    public class ParametersControl : FlowLayoutPanel
    {
        #region Fields

        /// <summary>
        /// Column holding the parameter code in the data section rows; DisplayData and the new-row
        /// handler read and write it. Setup reads the reference rows through the constant instead,
        /// so changing this leaves that lookup alone.
        /// </summary>
        private string _paramCode = EQUIS_PARAM_CODE;
        /// <summary>
        /// Column each created control edits; Setup copies it into every control, so changing it
        /// later needs another Setup call.
        /// </summary>
        private string _paramValue = "param_value";
        private List<ParamCodeData> _paramCodes = new List<ParamCodeData>();

        /// <summary>
        /// Maps each parameter code to its control. Dictionary.Add throws on a repeated code, so a
        /// duplicate code in the reference rows or the list stops Setup partway through.
        /// </summary>
        private Dictionary<string, ProxyControl> proxyControls = new Dictionary<string, ProxyControl>();
        /// <summary>
        /// Key value of the parent record shown last; new rows made by the event handler get this
        /// value in the key column.
        /// </summary>
        private string _currentParentKey;
        private Format _edgeFormat;
        #endregion Fields
        public Format EdgeFormat
        {
            get
            {
                return this._edgeFormat;
            }

            set
            {
                this._edgeFormat = value;
            }
        }
        public string TableName
        {
            get; set;
        }

        public string TableParamCode
        {
            get
            {
                return this._paramCode;
            }

            set
            {
                this._paramCode = value;
            }
        }

        public string TableParamValue
        {
            get
            {
                return this._paramValue;
            }

            set
            {
                this._paramValue = value;
            }
        }

        public string ReferenceTableName
        {
            get; set;
        }
        public string ContextKey
        {
            get; set;
        }
        public bool SameWidths
        {
            get; set;
        }
        public string KeyColumn
        {
            get; set;
        }

        public List<ParamCodeData> ParamCodes
        {
            get
            {
                return this._paramCodes;
            }

            set
            {
                this._paramCodes = value;
            }
        }
        
        /// <summary>
        /// EdgeFormat is still null here, so Setup builds nothing; callers set the properties and
        /// then call Setup again.
        /// </summary>
        public ParametersControl()
        {
            this.Setup();
        }

        #region    Constructor

        public ParametersControl(
            Format edgeFormat,
            string tableName,
            string referenceTableName,
            string contextKey,
            string keyColumn)
        {
            this.EdgeFormat = edgeFormat;
            this.TableName = tableName;
            this.ReferenceTableName = referenceTableName;
            this.ContextKey = contextKey;
            this.KeyColumn = keyColumn;
            this.Setup();
        }

        public ParametersControl(Format edgeFormat, string tableName, List<ParamCodeData> paramCodes, string keyColumn)
        {
            this.EdgeFormat = edgeFormat;
            this.TableName = tableName;
            this.KeyColumn = keyColumn;
            // A null list keeps the empty default, which yields a panel with no controls.
            if (paramCodes != null)
            {
                this.ParamCodes = paramCodes;
            }

            this.Setup();
        }
        #endregion Constructor

        #region    Setup
        /// <summary>
        /// Rebuilds all controls from scratch, so it can be called again after properties change.
        /// With a reference table name it needs that table and its context column to exist, or
        /// nothing is built; without one it uses ParamCodes.
        /// </summary>
        public void Setup()
        {
            this.Controls.Clear();
            this.proxyControls.Clear();
            if (this.EdgeFormat != null)
            {
                if (this.ReferenceTableName != null)
                {
                    if (this.EdgeFormat.Rvf.Tables.Contains(this.ReferenceTableName) &&
                        this.EdgeFormat.Rvf.Tables[this.ReferenceTableName].Columns.Contains(EQUIS_CONTEXT))
                    {
                        // Quotes in the context key are doubled so the filter expression stays
                        // valid.
                        DataRow[] rvfRows = this.EdgeFormat.Rvf.Tables[this.ReferenceTableName].Select(
                            string.Format("[{0}] = '{1}'", EQUIS_CONTEXT, EscapeFilterValue(this.ContextKey)));
                       
                        for (int i = 0; i < rvfRows.Length; i++)
                        {
                            ProxyControl proxyControl = new ProxyControl();
                            proxyControl.Name = "proxyControl" + i.ToString();
                            proxyControl.ProxyControlType = ProxyControl.ControlType.TextBox;
                            proxyControl.ProxyDefaultTextboxWidth = null;
                            // The label uses the description when present and falls back to the
                            // code, so a row with a null description still gets a readable label.
                            if (!rvfRows[i].IsNull(EQUIS_PARAM_DESC))
                            {
                                proxyControl.ProxyLabelOverride = rvfRows[i][EQUIS_PARAM_DESC].ToString();
                            }
                            else
                            {
                                proxyControl.ProxyLabelOverride = rvfRows[i][EQUIS_PARAM_CODE].ToString();
                            }

                                proxyControl.ProxyLayout = ProxyControl.Layout.SideBySide;
                            proxyControl.ProxyMultiLineTextBox = false;
                                proxyControl.ProxySectionField = this._paramValue;
                                proxyControl.ProxySectionName = this.TableName;
                            proxyControl.ProxySizeMethod = ProxyControl.SizeMethod.Auto;
                            proxyControl.RadioCheckDisplayText = true;
                            proxyControl.Margin = new Padding(0, 3, 0, 3);
                            proxyControl.RadioCheckTextAbove = false;
                            // Width is taken from the panel at this moment and is not updated if
                            // the panel resizes later.
                            proxyControl.Size = new System.Drawing.Size(this.Width, 22);
                            proxyControl.TabIndex = i;
                            proxyControl.EdgeFormat = this.EdgeFormat;
                            // Tag carries the parameter code so the no-row handler can tell which
                            // parameter a new row is for.
                            proxyControl.Tag = rvfRows[i][EQUIS_PARAM_CODE].ToString();
                            this.Controls.Add(proxyControl);
                            this.proxyControls.Add(rvfRows[i][
                                 EQUIS_PARAM_CODE].ToString(),
                                 proxyControl);
                            // Allowing entry with no bound row makes the binder raise the event
                            // below instead of rejecting input.
                            if (proxyControl.ProxyControlRowBinder != null)
                            {
                                proxyControl.ProxyControlRowBinder.AllowNoRowDataEntry = true;
                                proxyControl.ProxyControlRowBinder.NoRowPresentForDataEntry +=
                                    new IControlRowBinder.NoRowPresentForDataEntryEventHandler(this.ProxyControlRowBinder_NoRowPresentForDataEntry);
                            }
                            // Controls stay disabled until DisplayData receives a parent row.
                            proxyControl.Enabled = false;
                        }
                    }
                }
                else
                {
                    // Same control settings as the reference branch, but labels and codes come
                    // from the supplied list, in list order.
                    for (int i = 0; i < this._paramCodes.Count; i++)
                    {
                        ProxyControl proxyControl = new ProxyControl();
                        proxyControl.Name = "proxyControl" + i.ToString();
                        proxyControl.ProxyControlType = ProxyControl.ControlType.TextBox;
                        proxyControl.ProxyDefaultTextboxWidth = null;
                        proxyControl.ProxyLabelOverride = this._paramCodes[i].DisplayString;
                        proxyControl.ProxyLayout = ProxyControl.Layout.SideBySide;
                        proxyControl.ProxyMultiLineTextBox = false;
                        proxyControl.ProxySectionField = this._paramValue;
                        proxyControl.ProxySectionName = this.TableName;
                        proxyControl.ProxySizeMethod = ProxyControl.SizeMethod.Auto;
                        proxyControl.RadioCheckDisplayText = true;
                        proxyControl.Margin = new Padding(0, 3, 0, 3);
                        proxyControl.RadioCheckTextAbove = false;
                        proxyControl.Size = new System.Drawing.Size(this.Width, 22);
                        proxyControl.TabIndex = i;
                        proxyControl.EdgeFormat = this.EdgeFormat;
                        proxyControl.Tag = this._paramCodes[i].ParamCode;
                        this.Controls.Add(proxyControl);
                        this.proxyControls.Add(this._paramCodes[i].ParamCode, proxyControl);
                        if (proxyControl.ProxyControlRowBinder != null)
                        {
                            proxyControl.ProxyControlRowBinder.AllowNoRowDataEntry = true;
                            proxyControl.ProxyControlRowBinder.NoRowPresentForDataEntry +=
                                new IControlRowBinder.NoRowPresentForDataEntryEventHandler(this.ProxyControlRowBinder_NoRowPresentForDataEntry);
                        }
                        proxyControl.Enabled = false;
                    }
                }
            }
        }

        #endregion Setup

        #region Methods
        /// <summary>
        /// Clears every control, then fills those whose code has a row under the given parent
        /// record. A null row leaves all controls reset and disabled; rows whose code has no
        /// control are skipped.
        /// </summary>
        public void DisplayData(DataRow dataRow)
        {
            // Cleared first so a parent key left over from an earlier call is not used when the
            // table or key column is missing below.
            this._currentParentKey = null;

            bool enabled = dataRow != null;

            foreach (KeyValuePair<
                string,
                ProxyControl> pc
                in this.proxyControls)
            {
                pc.Value.Reset();
                pc.Value.Enabled = enabled;
            }

            if (enabled && this.EdgeFormat.Edd.Tables.Contains(this.TableName) && this.EdgeFormat.Edd.Tables[this.TableName].Columns.Contains(this.KeyColumn))
            {
                this._currentParentKey = dataRow[this.KeyColumn].ToString();
                // Example: a parent key of A'1 becomes the filter [key] = 'A''1', which matches
                // the value A'1.
                DataRow[] paramRows = this.EdgeFormat.Edd.Tables[this.TableName].Select(string.Format("[{0}] = '{1}'", this.KeyColumn, EscapeFilterValue(this._currentParentKey)));
                foreach (DataRow paramRow in paramRows)
                {
                    if (this.proxyControls.ContainsKey(paramRow[this._paramCode].ToString()))
                    {
                        this.proxyControls[paramRow[this._paramCode].ToString()].DisplayRow(paramRow);
                    }
                }
            }
        }

        /// <summary>
        /// Doubles single quotes for use inside a quoted DataTable filter literal, e.g. O'Neil
        /// becomes O''Neil. A null input is returned as null, which string.Format writes as
        /// nothing.
        /// </summary>
        private static string EscapeFilterValue(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }
        #endregion Methods

        #region EventHandlers
        /// <summary>
        /// Runs when a user enters a value into a control that has no row. It creates a row in the
        /// section table, sets the current parent key and the parameter code taken from Tag, lets
        /// the binder copy the entered value in, adds the row, and then shows it so later edits go
        /// to that row.
        /// </summary>
        private void ProxyControlRowBinder_NoRowPresentForDataEntry(ref IControlRowBinder sender, string value)
        {
            // The editing control sits three parent levels below its ProxyControl, so each level
            // is checked before the walk up.
            if (sender != null && sender.Control != null && sender.Control.Parent != null && sender.Control.Parent.Parent != null && sender.Control.Parent.Parent.Parent != null)
            {
                ProxyControl pc = sender.Control.Parent.Parent.Parent as ProxyControl;

                if (pc != null)
                {
                    DataRow record = this.EdgeFormat.Edd.Tables[this.TableName].NewRow();

                    record[this.KeyColumn] = this._currentParentKey;
                    // The code comes from the Tag that Setup set on this control.
                    record[this._paramCode] = pc.Tag.ToString();

                    // The row is filled before Rows.Add, so it enters the table with its key, code
                    // and value already set.
                    sender.PopulateRow(ref record);

                    this.EdgeFormat.Edd.Tables[this.TableName].Rows.Add(record);

                    DataRow[] dr = new DataRow[] { record };
                    sender.DisplayRows(ref dr);
                }
            }
        }
        #endregion EventHandlers
        #region Structs

        /// <summary>
        /// One entry for the list-driven branch of Setup: ParamCode becomes the dictionary key and
        /// Tag, and DisplayString becomes the label.
        /// </summary>
        [System.SerializableAttribute()]
        public struct ParamCodeData
        {
            public string ParamCode;

            public string DisplayString;
        }
        #endregion Structs

        #region Constants
        private const string EQUIS_PARAM_CODE = "param_code";
        private const string EQUIS_PARAM_DESC = "param_desc";
        private const string EQUIS_CONTEXT = "context";
        #endregion Constants
    }
}
