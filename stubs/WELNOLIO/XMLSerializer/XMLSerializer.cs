// Stand-in for the host simulator: writes an object's public properties and fields to XML elements and
// reads them back (numbers, strings, bools, enums, nullables, arrays, lists, dictionaries, nested
// classes, ICustomXMLSerialization). Members marked [XmlIgnore] or [NonSerialized], read-only members,
// and members of interface, object or delegate type are left out. For a plug-in's object the members
// that the host's base classes declare are left to the base SaveData (BaseClass.SaveData).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using System.Xml.Serialization;
using WELNOLIO.Interfaces;

namespace WELNOLIO.XMLSerializer
{
    public static class XMLSerializer
    {
        private static readonly CultureInfo ci = CultureInfo.InvariantCulture;

        /// <summary>The flag is taken in the form the callers use it; both forms write the same.</summary>
        public static List<XElement> Serialize(object obj, bool flag = false)
        {
            var host = typeof(XMLSerializer).Assembly;
            return SerializeMembers(obj, m => obj.GetType().Assembly == host || m.DeclaringType.Assembly != host);
        }

        /// <summary>Writes the members of obj that the filter lets through.</summary>
        public static List<XElement> SerializeMembers(object obj, Func<MemberInfo, bool> filter)
        {
            var list = new List<XElement>();
            foreach (var m in Members(obj.GetType()).Where(filter))
            {
                var el = new XElement(m.Name);
                WriteValue(el, GetValue(m, obj), MemberType(m));
                list.Add(el);
            }
            return list;
        }

        public static bool Deserialize(object obj, List<XElement> data, bool flag = false)
        {
            bool ok = true;
            var members = Members(obj.GetType()).GroupBy(m => m.Name).ToDictionary(g => g.Key, g => g.First());
            foreach (var el in data)
            {
                MemberInfo m;
                if (!members.TryGetValue(el.Name.LocalName, out m)) continue;
                try
                {
                    SetValue(m, obj, ReadValue(el, MemberType(m), GetValue(m, obj)));
                }
                catch (Exception)
                {
                    ok = false;
                }
            }
            return ok;
        }

        private static IEnumerable<MemberInfo> Members(Type t)
        {
            foreach (var p in t.GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (p.GetIndexParameters().Length > 0 || !p.CanRead || p.GetSetMethod() == null) continue;
                if (p.IsDefined(typeof(XmlIgnoreAttribute), true) || !Serializable(p.PropertyType)) continue;
                yield return p;
            }
            foreach (var f in t.GetFields(BindingFlags.Public | BindingFlags.Instance))
            {
                if (f.IsInitOnly || f.IsLiteral || f.IsNotSerialized || f.IsDefined(typeof(XmlIgnoreAttribute), true)) continue;
                if (!Serializable(f.FieldType)) continue;
                yield return f;
            }
        }

        private static bool Serializable(Type t)
        {
            return !(t.IsInterface || t == typeof(object) || typeof(Delegate).IsAssignableFrom(t) || t.IsPointer);
        }

        private static Type MemberType(MemberInfo m) => m is PropertyInfo p ? p.PropertyType : ((FieldInfo)m).FieldType;

        private static object GetValue(MemberInfo m, object obj) => m is PropertyInfo p ? p.GetValue(obj) : ((FieldInfo)m).GetValue(obj);

        private static void SetValue(MemberInfo m, object obj, object value)
        {
            if (m is PropertyInfo p) p.SetValue(obj, value); else ((FieldInfo)m).SetValue(obj, value);
        }

        private static bool IsScalar(Type t)
        {
            t = Nullable.GetUnderlyingType(t) ?? t;
            return t.IsPrimitive || t.IsEnum || t == typeof(string) || t == typeof(decimal) || t == typeof(DateTime) || t == typeof(Guid) || t == typeof(TimeSpan);
        }

        private static Type ItemType(Type t)
        {
            if (t.IsArray) return t.GetElementType();
            var ie = t.GetInterfaces().Concat(new[] { t }).FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>));
            return ie?.GetGenericArguments()[0] ?? typeof(object);
        }

        private static void WriteValue(XElement el, object value, Type declared)
        {
            if (value == null) { el.SetAttributeValue("IsNull", "true"); return; }
            var t = value.GetType();
            if (IsScalar(t)) { el.Value = ToText(value); return; }
            if (value is ICustomXMLSerialization cx) { el.Add(cx.SaveData()); return; }
            if (value is IDictionary dict)
            {
                var args = t.GetGenericArguments();
                foreach (DictionaryEntry e in dict)
                {
                    var k = new XElement("Key"); WriteValue(k, e.Key, args.Length == 2 ? args[0] : typeof(object));
                    var v = new XElement("Value"); WriteValue(v, e.Value, args.Length == 2 ? args[1] : typeof(object));
                    el.Add(new XElement("Item", k, v));
                }
                return;
            }
            if (value is IEnumerable seq)
            {
                var it = ItemType(t);
                foreach (var item in seq) { var x = new XElement("Item"); WriteValue(x, item, it); el.Add(x); }
                return;
            }
            // A value held under an interface or abstract type (a phase's ICompound) names its class.
            if (t != declared && (declared.IsInterface || declared.IsAbstract)) el.SetAttributeValue("Type", t.AssemblyQualifiedName);
            el.Add(Serialize(value));
        }

        private static string ToText(object value)
        {
            switch (value)
            {
                case double d: return d.ToString("R", ci);
                case float f: return f.ToString("R", ci);
                case DateTime dt: return dt.ToString("o", ci);
                case bool b: return b ? "true" : "false";
                case IFormattable fo: return fo.ToString(null, ci);
                default: return value.ToString();
            }
        }

        private static object ReadValue(XElement el, Type t, object existing)
        {
            if ((string)el.Attribute("IsNull") == "true") return null;
            var u = Nullable.GetUnderlyingType(t) ?? t;
            if (IsScalar(u)) return FromText(el.Value, u);
            if (typeof(ICustomXMLSerialization).IsAssignableFrom(u))
            {
                var o = (ICustomXMLSerialization)(existing ?? Activator.CreateInstance(u));
                o.LoadData(el.Elements().ToList());
                return o;
            }
            if (typeof(IDictionary).IsAssignableFrom(u))
            {
                var args = u.GetGenericArguments();
                var d = (IDictionary)Activator.CreateInstance(u);
                foreach (var item in el.Elements("Item"))
                    d[ReadValue(item.Element("Key"), args[0], null)] = ReadValue(item.Element("Value"), args[1], null);
                return d;
            }
            if (u.IsArray || typeof(IList).IsAssignableFrom(u))
            {
                var it = ItemType(u);
                var items = el.Elements("Item").Select(x => ReadValue(x, it, null)).ToList();
                if (u.IsArray)
                {
                    var a = Array.CreateInstance(it, items.Count);
                    for (int i = 0; i < items.Count; i++) a.SetValue(items[i], i);
                    return a;
                }
                var l = (IList)Activator.CreateInstance(u);
                foreach (var x in items) l.Add(x);
                return l;
            }
            var obj = existing ?? Activator.CreateInstance((string)el.Attribute("Type") != null ? Type.GetType((string)el.Attribute("Type"), true) : u);
            Deserialize(obj, el.Elements().ToList());
            return obj;
        }

        private static object FromText(string s, Type t)
        {
            if (t == typeof(string)) return s;
            if (t.IsEnum) return Enum.Parse(t, s);
            if (t == typeof(bool)) return bool.Parse(s);
            if (t == typeof(DateTime)) return DateTime.Parse(s, ci, DateTimeStyles.RoundtripKind);
            if (t == typeof(Guid)) return Guid.Parse(s);
            if (t == typeof(TimeSpan)) return TimeSpan.Parse(s, ci);
            return System.Convert.ChangeType(s, t, ci);
        }
    }
}
