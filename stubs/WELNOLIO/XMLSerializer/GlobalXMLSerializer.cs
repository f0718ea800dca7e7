// Stand-in for the host simulator: the serializer under the global namespace XMLSerializer, which some
// plug-in files import with `using XMLSerializer;`. It hands every call to WELNOLIO.XMLSerializer.
using System.Collections.Generic;
using System.Xml.Linq;

namespace XMLSerializer
{
    public static class XMLSerializer
    {
        public static List<XElement> Serialize(object obj, bool flag = false) => WELNOLIO.XMLSerializer.XMLSerializer.Serialize(obj, flag);

        public static bool Deserialize(object obj, List<XElement> data, bool flag = false) => WELNOLIO.XMLSerializer.XMLSerializer.Deserialize(obj, data, flag);
    }
}
