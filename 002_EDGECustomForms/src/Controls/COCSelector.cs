using EDGE.CustomForms.Helpers;
using SyreRa.EDGE;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace EDGE.CustomForms.Controls
{
    public partial class COCSelector : UserControl
    {
        #region Members

        private const string COC_TABLE = "COC_v1";
        private const string COC_SPM_TABLE = "SampleCOCSPM_v1";
        private const string COC_BOTTLE_TABLE = "ContractMagSPM_Bottles";

        public event EventHandler COCChanged;

        Dictionary<string, CheckBox> _magsCheckbox = new Dictionary<string, CheckBox>();
        Dictionary<string, CheckBox> _spmMagsCheckbox = new Dictionary<string, CheckBox>();
        List<CheckBox> _tempMagsCheckbox = new List<CheckBox>();
        Format _edgeFormat;
        Font _boldFont = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
        Font _plainFont = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
        bool _loading = false;
        string _cocId;
        string _sampleCode;
        float checkboxMaxWidth = 0;

        #endregion

        public COCSelector()
        {
            InitializeComponent();
        }

        private static string EscapeFilterValue(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        public void SetUp(Format edgeFormat, List<string> overrideAnalytesGroups, List<string> overrideAnalytesMembers)
        {
            _edgeFormat = edgeFormat;
            _flowLayoutPanel.Controls.Clear();
            _magsCheckbox.Clear();
            _spmMagsCheckbox.Clear();
            _tempMagsCheckbox.Clear();

            List<string> analyteGroups = new List<string>();
            List<string> analyteMembers = new List<string>();

            if (edgeFormat != null)
            {
                if (overrideAnalytesGroups != null || overrideAnalytesMembers != null)
                {
                    analyteGroups = overrideAnalytesGroups ?? new List<string>();
                    analyteMembers = overrideAnalytesMembers ?? new List<string>();
                }
                else
                {
                    analyteGroups = EnumSettingsHelper.GetCOCGroups(_edgeFormat.Edd);
                    analyteMembers = EnumSettingsHelper.GetCOCMembers(_edgeFormat.Edd);
                }

                //use a dummy checkbox to measure each text
                CheckBox dummyCheckBox = new CheckBox();
                Graphics g = dummyCheckBox.CreateGraphics();
                SizeF size;

                DataRow[] rows;
                if (_edgeFormat != null && _edgeFormat.Rvf != null && _edgeFormat.Rvf.Tables.Contains("rt_analyte"))
                {
                    foreach (string analyteMember in analyteMembers)
                    {
                        rows = _edgeFormat.Rvf.Tables["rt_analyte"].Select(string.Format("[chemical_name] = '{0}'", EscapeFilterValue(analyteMember)));
                        if (rows.Length > 0 && !_magsCheckbox.ContainsKey(analyteMember.ToUpper()))
                        {
                            CheckBox cb = new CheckBox();
                            cb.Text = analyteMember;
                            cb.Width = (int)checkboxMaxWidth + 200;
                            _flowLayoutPanel.Controls.Add(cb);
                            cb.CheckedChanged += cb_CheckedChanged;
                            _magsCheckbox.Add(analyteMember.ToUpper(), cb);
                            size = g.MeasureString(cb.Text, dummyCheckBox.Font);
                            if (size.Width > checkboxMaxWidth)
                            {
                                checkboxMaxWidth = size.Width;
                            }
                        }
                    }
                }

                if (_edgeFormat != null && _edgeFormat.Rvf != null && _edgeFormat.Rvf.Tables.Contains("rt_mth_anl_group"))
                {
                    foreach (string analyteGroup in analyteGroups)
                    {
                        rows = _edgeFormat.Rvf.Tables["rt_mth_anl_group"].Select(string.Format("[method_analyte_group_code] = '{0}'", EscapeFilterValue(analyteGroup)));
                        if (rows.Length > 0 && !_magsCheckbox.ContainsKey(analyteGroup.ToUpper()))
                        {
                            CheckBox cb = new CheckBox();
                            cb.Text = analyteGroup;
                            cb.Width = (int)checkboxMaxWidth + 200;
                            _flowLayoutPanel.Controls.Add(cb);
                            cb.CheckedChanged += cb_CheckedChanged;
                            _magsCheckbox.Add(analyteGroup.ToUpper(), cb);
                            size = g.MeasureString(cb.Text, dummyCheckBox.Font);
                            if (size.Width > checkboxMaxWidth)
                            {
                                checkboxMaxWidth = size.Width;
                            }
                        }
                    }
                }

                foreach(CheckBox cb in _magsCheckbox.Values)
                {
                    cb.Width = (int)checkboxMaxWidth + 200;
                }
            }
        }

        public void SetUp(Format edgeFormat)
        {
            SetUp(edgeFormat, null, null);
        }

        private void cb_CheckedChanged(object sender, EventArgs e)
        {
            if (!_loading)
            {
                CheckBox cb = sender as CheckBox;
                if (cb != null)
                {
                    if (_edgeFormat != null && _edgeFormat.Edd != null && _edgeFormat.Edd.Tables.Contains(COC_SPM_TABLE))
                    {
                        DataRow[] rows = _edgeFormat.Edd.Tables[COC_SPM_TABLE].Select(string.Format("[{0}] = '{1}' and [{2}] = '{3}' and [{4}] = '{5}'",
                                            "chain_of_custody", EscapeFilterValue(_cocId),
                                            "sys_sample_code", EscapeFilterValue(_sampleCode),
                                            "method_analyte_group_code", EscapeFilterValue(cb.Text)));

                        if (cb.Checked)
                        {
                            //add new COCSample record
                            if (rows.Length == 0)
                            {
                                DataRow newRow = _edgeFormat.Edd.Tables[COC_SPM_TABLE].NewRow();
                                newRow["chain_of_custody"] = _cocId;
                                newRow["sys_sample_code"] = _sampleCode;
                                newRow["method_analyte_group_code"] = cb.Text.ToString();
                                if (cb.Tag != null && !string.IsNullOrEmpty(cb.Tag.ToString()))
                                {
                                    newRow["spm_contract_mag_id"] = cb.Tag.ToString();
                                }

                                _edgeFormat.Edd.Tables[COC_SPM_TABLE].Rows.Add(newRow);

                                if (_edgeFormat.Edd.Tables.Contains(COC_BOTTLE_TABLE))
                                {
                                    DataRow[] contractMagsSPMBottleRows = _edgeFormat.Edd.Tables[COC_BOTTLE_TABLE].Select(string.Format("sys_sample_code = '{0}' and method_analyte_group_code = '{1}'", EscapeFilterValue(_sampleCode), EscapeFilterValue(cb.Text)));
                                    foreach (DataRow spmRow in contractMagsSPMBottleRows)
                                    {
                                        spmRow["chain_of_custody"] = _cocId;
                                    }
                                }
                            }
                        }
                        else
                        {
                            foreach (DataRow row in rows)
                            {
                                _edgeFormat.Edd.Tables[COC_SPM_TABLE].Rows.Remove(row);

                                if (_edgeFormat.Edd.Tables.Contains(COC_BOTTLE_TABLE))
                                {
                                    DataRow[] contractMagsSPMBottleRows = _edgeFormat.Edd.Tables[COC_BOTTLE_TABLE].Select(string.Format("sys_sample_code = '{0}' and method_analyte_group_code = '{1}'", EscapeFilterValue(_sampleCode), EscapeFilterValue(cb.Text)));
                                    foreach (DataRow spmRow in contractMagsSPMBottleRows)
                                    {
                                        spmRow["chain_of_custody"] = DBNull.Value;
                                    }
                                }
                            }
                        }
                    }

                    if (COCChanged != null)
                    {
                        COCChanged(this, new EventArgs());
                    }
                }
            }
        }

        public void UpdateSampleCode(string locationCode, string sampleCode)
        {
            if (sampleCode == null)
            {
                DisplayData(_cocId, locationCode, sampleCode);
            }
            else
            {
                _sampleCode = sampleCode;
            }
        }

        /// <summary>
        /// Displays the data.
        /// </summary>
        /// <param name="cocId">The coc id.</param>
        /// <param name="locationCode">The location code.</param>
        /// <param name="sampleCode">The sample code.</param>
        public void DisplayData(string cocId, string locationCode, string sampleCode)
        {
            _cocId = cocId;
            _sampleCode = sampleCode;
            _loading = true;

            if (_edgeFormat != null && _edgeFormat.Edd != null && _edgeFormat.Edd.Tables.Contains(COC_TABLE))
            {
                DataRow[] cocRows = _edgeFormat.Edd.Tables[COC_TABLE].Select(string.Format("[{0}] = '{1}'", 
                                    "chain_of_custody", EscapeFilterValue(cocId)));

                if (cocRows.Length > 0 && sampleCode != null)
                {
                    this.Enabled = true;

                    int count = _flowLayoutPanel.Controls.OfType<CheckBox>().Count();
                    foreach (CheckBox cb in _flowLayoutPanel.Controls.OfType<CheckBox>())
                    {
                        cb.Checked = false;
                        cb.Font = _plainFont;
                    }

                    UpdateDisplaySPMScheduledCOC(locationCode, sampleCode, cocRows[0]["lab_code"].ToString());

                    foreach (CheckBox cb in _tempMagsCheckbox)
                    {
                        _flowLayoutPanel.Controls.Remove(cb);
                    }

                    _tempMagsCheckbox.Clear();

                    DataRow[] cocSampleRows = _edgeFormat.Edd.Tables[COC_SPM_TABLE].Select(string.Format("[{0}] = '{1}' and [{2}] = '{3}'", "chain_of_custody", EscapeFilterValue(cocId), "sys_sample_code", EscapeFilterValue(sampleCode)));

                    foreach (DataRow row in cocSampleRows)
                    {
                        if (!row.IsNull("method_analyte_group_code"))
                        {
                            if (_magsCheckbox.ContainsKey(row["method_analyte_group_code"].ToString().ToUpper()))
                            {
                                _magsCheckbox[row["method_analyte_group_code"].ToString().ToUpper()].Checked = true;
                            }
                            else if (_spmMagsCheckbox.ContainsKey(row["method_analyte_group_code"].ToString().ToUpper()))
                            {
                                _spmMagsCheckbox[row["method_analyte_group_code"].ToString().ToUpper()].Checked = true;
                            }
                            else
                            {
                                CheckBox cbExtra = new CheckBox();
                                cbExtra.Checked = true;
                                cbExtra.Text = row["method_analyte_group_code"].ToString();
                                cbExtra.Width = (int)checkboxMaxWidth + 200;
                                _flowLayoutPanel.Controls.Add(cbExtra);
                                _tempMagsCheckbox.Add(cbExtra);
                                cbExtra.CheckedChanged += cb_CheckedChanged;
                            }
                        }
                    }
                }
                else
                {
                    this.Enabled = false;
                }
            }

            _loading = false;
        }

        private void UpdateDisplaySPMScheduledCOC(string locationCode, string sampleCode, string labCode)
        {
            Dictionary<string, string> analyteGroups = new Dictionary<string, string>();
            Dictionary<string, string> analyteMembers = new Dictionary<string, string>();

            if (_edgeFormat != null && _edgeFormat.Edd != null && 
                _edgeFormat.Edd.Tables.Contains("SampleSPM_v1") && _edgeFormat.Edd.Tables.Contains("ResultsSPM_v1") && _edgeFormat.Edd.Tables.Contains("ContractSPM_v1") && _edgeFormat.Edd.Tables.Contains("ContractMagSPM_v1"))
            {
                DataRow[] sampleRows = _edgeFormat.Edd.Tables["SampleSPM_v1"].Select(string.Format("sys_loc_code = '{0}' and sys_sample_code = '{1}'", EscapeFilterValue(locationCode), EscapeFilterValue(sampleCode)));
                if(sampleRows.Length > 0)
                {
                    string sampleId = sampleRows[0]["sample_id"].ToString();
                    List<object> spmMagIds = _edgeFormat.Edd.Tables["ResultsSPM_v1"].AsEnumerable().Where(row => row["sample_id"].ToString() == sampleId).Select(row => row["spm_contract_mag_id"]).Distinct().ToList();
                    StringBuilder sb = new StringBuilder();
                    foreach(object o in spmMagIds)
                    {
                        if(sb.Length > 0)
                        {
                            sb.Append(" or ");
                        }
                        sb.Append(string.Format("spm_contract_mag_id = '{0}'", EscapeFilterValue(Convert.ToString(o))));
                    }

                    DataRow[] spmContract = _edgeFormat.Edd.Tables["ContractSPM_v1"].Select(string.Format("contractor_code = '{0}'", EscapeFilterValue(labCode)));
                    string contractID = string.Empty;
                    if (spmContract.Length > 0 && !string.IsNullOrEmpty(spmContract[0]["spm_contract_id"].ToString()))
                    {
                        contractID = spmContract[0]["spm_contract_id"].ToString();
                    }
                    
                    if (contractID.Length > 0  && sb.Length > 0)
                    {
                        DataRow[] contractMagsSPM = _edgeFormat.Edd.Tables["ContractMagSPM_v1"].Select(string.Format("spm_contract_id = '{0}' and ({1}) and (group_type is null or group_type not like '%field%')", EscapeFilterValue(contractID), sb));
                        foreach (DataRow spmRow in contractMagsSPM)
                        {
                            if (!spmRow.IsNull("method_analyte_group_code"))
                            {
                                if (!spmRow.IsNull("analytic_method"))
                                {
                                    if(_magsCheckbox.ContainsKey(spmRow["analytic_method"].ToString().ToUpper()))
                                    {
                                        _magsCheckbox[spmRow["analytic_method"].ToString().ToUpper()].Font = _boldFont;
                                        _magsCheckbox[spmRow["analytic_method"].ToString().ToUpper()].Tag = spmRow["spm_contract_mag_id"].ToString();
                                    }
                                    else if(!analyteMembers.ContainsKey(spmRow["analytic_method"].ToString()))
                                    {
                                        analyteMembers.Add(spmRow["analytic_method"].ToString(), spmRow["spm_contract_mag_id"].ToString());
                                    }
                                }
                                else
                                {
                                    if (_magsCheckbox.ContainsKey(spmRow["method_analyte_group_code"].ToString().ToUpper()))
                                    {
                                        _magsCheckbox[spmRow["method_analyte_group_code"].ToString().ToUpper()].Font = _boldFont;
                                        _magsCheckbox[spmRow["method_analyte_group_code"].ToString().ToUpper()].Tag = spmRow["spm_contract_mag_id"].ToString();
                                    }
                                    else if(!analyteGroups.ContainsKey(spmRow["method_analyte_group_code"].ToString()))
                                    {
                                        analyteGroups.Add(spmRow["method_analyte_group_code"].ToString(), spmRow["spm_contract_mag_id"].ToString());
                                    }
                                }
                            }
                        }
                    }
                }
            }

            UpdateMissingSPM(analyteGroups, analyteMembers);
        }

        private void UpdateMissingSPM(Dictionary<string, string> analyteGroups, Dictionary<string, string> analyteMembers)
        {
            Dictionary<string, CheckBox> temp = new Dictionary<string, CheckBox>();

            foreach (string analyteMember in analyteMembers.Keys)
            {
                if (_spmMagsCheckbox.ContainsKey(analyteMember.ToUpper()))
                {
                    _spmMagsCheckbox[analyteMember.ToUpper()].Font = _boldFont;
                    _spmMagsCheckbox[analyteMember.ToUpper()].Tag = analyteMembers[analyteMember];
                    temp.Add(analyteMember.ToUpper(), _spmMagsCheckbox[analyteMember.ToUpper()]);
                    _spmMagsCheckbox.Remove(analyteMember.ToUpper());
                }
                else
                {
                    CheckBox cbExtra = new CheckBox();
                    cbExtra.Font = _boldFont;
                    cbExtra.Text = analyteMember;
                    cbExtra.Tag = analyteMembers[analyteMember];
                    cbExtra.Width = (int)checkboxMaxWidth + 200;
                    _flowLayoutPanel.Controls.Add(cbExtra);
                    cbExtra.CheckedChanged += cb_CheckedChanged;
                    temp.Add(analyteMember.ToUpper(), cbExtra);
                }
            }

            foreach (string analyteGroup in analyteGroups.Keys)
            {
                if (_spmMagsCheckbox.ContainsKey(analyteGroup.ToUpper()))
                {
                    _spmMagsCheckbox[analyteGroup.ToUpper()].Font = _boldFont;
                    _spmMagsCheckbox[analyteGroup.ToUpper()].Tag = analyteGroups[analyteGroup];
                    temp.Add(analyteGroup.ToUpper(), _spmMagsCheckbox[analyteGroup.ToUpper()]);
                    _spmMagsCheckbox.Remove(analyteGroup.ToUpper());
                }
                else
                {
                    CheckBox cbExtra = new CheckBox();
                    cbExtra.Font = _boldFont;
                    cbExtra.Text = analyteGroup;
                    cbExtra.Tag = analyteGroups[analyteGroup];
                    cbExtra.Width = (int)checkboxMaxWidth + 200;
                    _flowLayoutPanel.Controls.Add(cbExtra);
                    cbExtra.CheckedChanged += cb_CheckedChanged;
                    temp.Add(analyteGroup.ToUpper(), cbExtra);
                }
            }

            //remove the checkboxes that are no longer scheduled from the flow layout
            foreach (CheckBox cb in _spmMagsCheckbox.Values)
            {
                _flowLayoutPanel.Controls.Remove(cb);
            }
            _spmMagsCheckbox = temp;
        }
    }
}
