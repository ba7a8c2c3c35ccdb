// Stand-in for the host's chain-of-custody helper: a field sample taken for a planned (SPM)
// sample gets the planned bottles (ContractMagSPM_Bottles) as its COC rows (SampleCOCSPM_v1).
using System.Data;
using System.Linq;
using SyreRa.EDP;

namespace SyreRa.EDGE.Extra.COC
{
    public static class COCHelpers
    {
        public static void GenerateCOCRecordsForSample(EddFormatDefinition efd, DataRow sample, bool replace)
        {
            DataTable bottles = efd.Tables["ContractMagSPM_Bottles"], coc = efd.Tables["SampleCOCSPM_v1"];
            if (bottles == null || coc == null || sample.IsNull("spm_sample_id")) return;
            string code = sample["sys_sample_code"].ToString().Replace("'", "''");
            if (replace)
                foreach (DataRow old in coc.Select("sys_sample_code = '" + code + "'")) old.Delete();
            foreach (DataRow b in bottles.Select("sample_id = '" + sample["spm_sample_id"].ToString().Replace("'", "''") + "'"))
            {
                DataRow r = coc.NewRow();
                foreach (DataColumn c in coc.Columns.Cast<DataColumn>().Where(c => bottles.Columns.Contains(c.ColumnName)))
                    r[c] = b[c.ColumnName];
                foreach (DataColumn c in coc.Columns.Cast<DataColumn>().Where(c => sample.Table.Columns.Contains(c.ColumnName) && r.IsNull(c)))
                    r[c] = sample[c.ColumnName];
                coc.Rows.Add(r);
            }
        }
    }
}
