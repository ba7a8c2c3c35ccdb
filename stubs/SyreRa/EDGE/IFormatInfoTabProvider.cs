// Stand-in for the host's format-info part that makes the format's tab forms.
using System.Collections.Generic;
namespace SyreRa.EDGE
{
    public interface IFormatInfoTabProvider
    {
        List<string> GetITabNames();
        Forms.ITabForm CreateITabForm(string tabName);
        bool CanCreateITabForm(string tabName);
    }
}
