// Stand-in for the host simulator: objects that write and read their own XML.
using System.Collections.Generic;
using System.Xml.Linq;

namespace WELNOLIO.Interfaces
{
    public interface ICustomXMLSerialization
    {
        List<XElement> SaveData();
        bool LoadData(List<XElement> data);
    }
}
