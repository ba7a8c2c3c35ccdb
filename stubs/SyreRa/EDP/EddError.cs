// Stand-in for the host's error settings of a load: the status (enabled, warning, disabled) of each code.
using System.Collections.Generic;

namespace SyreRa.EDP
{
    public class EddError
    {
        public enum ErrorStatus { Enabled, Warning, Disabled }

        private readonly Dictionary<EddErrors, ErrorStatus> _status = new Dictionary<EddErrors, ErrorStatus>();

        public void SetStatus(EddErrors code, ErrorStatus status) { _status[code] = status; }

        public ErrorStatus GetStatus(EddErrors code)
        {
            ErrorStatus s;
            return _status.TryGetValue(code, out s) ? s : ErrorStatus.Enabled;
        }
    }
}
