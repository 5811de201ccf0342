/*
 * Looks up a single item record by numeric id or by name in an "items.xml" file and answers
 * questions about it. A streaming reader scans the file for the first matching item element and
 * loads only that element into a small XmlDocument. ParseNano then turns it into a NanoData
 * holding its events and actions in hashtables keyed by their integer name. The query methods walk
 * those tables, translating codes through a Lookup object into names such as "ToUse", "OnUse",
 * "Self" and "Level". When an OnUse function such as UploadNano points at another item, they call
 * Find again and keep going along that chain.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Xml;

namespace Tormeria.EmuTools.CustomBuffs
{
    internal class NanoDataManager
    {
        private const string filename = "items.xml";
        private string FileName;
        public NanoDataManager(string workingDirectory)
        {
            // The full path is built once here, and every Find reopens and rescans this file from
            // the start.
            this.FileName = Path.Combine(workingDirectory, filename);
        }
        /// <summary>
        /// Returns null when no item element has a matching aoid attribute.
        /// </summary>
        public NanoData Find(int aoid)
        {
            return ParseNano(FindItemElement(aoid.ToString(), "aoid"));
        }
        public NanoData Find(string name)
        {
            return ParseNano(FindItemElement(name, "name"));
        }

        /// <summary>
        /// A null document, meaning nothing matched, gives back null instead of a NanoData. Pulse
        /// is true only for the exact text "yes", and int.Parse throws on any non-numeric aoid,
        /// nanoline, stackingorder or ncu.
        /// </summary>
        private NanoData ParseNano(XmlDocument doc)
        {
            if (doc == null) return null;

            string name = doc.DocumentElement.Attributes["name"].InnerText;
            string aoid = doc.DocumentElement.Attributes["aoid"].InnerText;
            string nl = doc.DocumentElement.Attributes["nanoline"].InnerText;
            string so = doc.DocumentElement.Attributes["stackingorder"].InnerText;
            string ncu = doc.DocumentElement.Attributes["ncu"].InnerText;
            bool pulse = doc.DocumentElement.Attributes["pulse"].InnerText == "yes" ? true : false;
            NanoData nano = new NanoData(name, int.Parse(aoid), int.Parse(nl), int.Parse(so), int.Parse(ncu), pulse);
            // Only "event" and "action" children are kept and any other node is skipped.
            // Hashtable.Add throws if two events, or two actions, in one item share a name.
            foreach (XmlNode node in doc.DocumentElement.ChildNodes)
            {
                switch (node.Name)
                {
                    case "event":
                        Event Evt = ParseEvent(node);
                        nano.Events.Add(Evt.name, Evt);
                        break;
                    case "action":
                        Action act = ParseAction(node);
                        nano.Actions.Add(act.Name, act);
                        break;
                    default:
                        break;
                }
            }
            return nano;
        }

        /// <summary>
        /// Each child node becomes one Requirment, with the target, attribute, value and operator
        /// codes parsed as integers and childoperator kept as text.
        /// </summary>
        private Action ParseAction(XmlNode node)
        {
            Action result = new Action();
            result.Name = int.Parse(node.Attributes["name"].InnerText);
            foreach (XmlNode n in node.ChildNodes)
            {
                Requirment r = new Requirment();
                r.Target = int.Parse(n.Attributes["target"].InnerText);
                r.Attribute = int.Parse(n.Attributes["attribute"].InnerText);
                r.Value = int.Parse(n.Attributes["value"].InnerText);
                r.Operator = int.Parse(n.Attributes["operator"].InnerText);
                r.ChildOperator = n.Attributes["childoperator"].InnerText;
                result.Requirements.Add(r);
            }
            return result;
        }

        /// <summary>
        /// Each child node becomes one Function, and all four attributes stay as raw strings; value
        /// can later be parsed as an item aoid.
        /// </summary>
        private Event ParseEvent(XmlNode node)
        {
            Event result = new Event();
            result.name = int.Parse(node.Attributes["name"].InnerText);
            foreach (XmlNode n in node.ChildNodes)
            {
                Function f = new Function();
                f.function = n.Attributes["function"].InnerText;
                f.target = n.Attributes["target"].InnerText;
                f.attribute = n.Attributes["attribute"].InnerText;
                f.value = n.Attributes["value"].InnerText;
                result.Functions.Add(f);
            }
            return result;
        }

        /// <summary>
        /// Compares the attribute's text exactly, without case folding, and stops at the first
        /// match. After a match, MoveToElement returns the reader to the element so that
        /// ReadOuterXml copies the whole item, children included.
        /// </summary>
        private XmlDocument FindItemElement(string itemName, string attributeName)
        {
            XmlDocument doc = null;
            var FileReader = new XmlTextReader(FileName);
            FileReader.XmlResolver = null;
            while (FileReader.Read())
            {
                if (FileReader.Name != "item") continue;
                FileReader.MoveToContent();
                FileReader.MoveToAttribute(attributeName);
                FileReader.ReadAttributeValue();
                if (FileReader.Value == itemName)
                {
                    FileReader.MoveToElement();
                    doc = new XmlDocument();
                    doc.LoadXml(FileReader.ReadOuterXml());
                    break;
                }
                // Returns the reader from the attribute to the element before the next Read, so
                // scanning carries on past this item.
                FileReader.MoveToElement();
            }
            FileReader.Close();
            return doc;
        }


        /// <summary>
        /// Returns the value of the first requirement in a ToUse action that is on Self and checks
        /// Level, or 0 when there is none. Hashtable enumeration order is not defined, so with
        /// several ToUse actions the one chosen is not fixed.
        /// </summary>
        public int MinCastLevel(NanoData nano)
        {
            foreach (Action act in nano.Actions.Values)
            {
                if (CustomBuffPage.Lookup.ActionName(act.Name) != "ToUse") continue;
                foreach (Requirment r in act.Requirements)
                    if (CustomBuffPage.Lookup.OpName(r.Target) == "Self" &&
                        CustomBuffPage.Lookup.AttributeName(r.Attribute) == "Level")
                        return r.Value;
            }
            return 0;
        }

        /// <summary>
        /// Unlike MinTargetLevel, this accepts a Level requirement on either Self or Target. When
        /// no such requirement exists, the first OnUse function that uploads or casts another nano
        /// hands the question on to the item whose aoid is in that function's value.
        /// </summary>
        public int MinTargetLevelEx(NanoData nano)
        {
            //search actions
            foreach (Action act in nano.Actions.Values)
                if (CustomBuffPage.Lookup.ActionName(act.Name) == "ToUse")
                    foreach (Requirment r in act.Requirements)
                        if (new[] { "Self", "Target" }.Contains(CustomBuffPage.Lookup.OpName(r.Target)))
                            if (CustomBuffPage.Lookup.AttributeName(r.Attribute) == "Level")
                                return r.Value;

            //search events
            foreach (Event evt in nano.Events.Values)
                if (CustomBuffPage.Lookup.OnName(evt.name) == "OnUse")
                    foreach (Function f in evt.Functions)
                        if (new[] { "UploadNano", "TeamCastNano", "AreaCastNano"}.Contains(f.function))
                            return MinTargetLevelEx(Find(int.Parse(f.value)));

            return 0;
        }
        /// <summary>
        /// Only a Level requirement on Target counts here. For an OnUse upload or cast, the
        /// referenced item is checked with MinTargetLevelEx, where a Self Level requirement also
        /// counts.
        /// </summary>
        public int MinTargetLevel(NanoData nano)
        {
            foreach (Action act in nano.Actions.Values)
            {
                if (CustomBuffPage.Lookup.ActionName(act.Name) != "ToUse") continue;

                foreach (Requirment r in act.Requirements)
                {
                    if (CustomBuffPage.Lookup.OpName(r.Target) != "Target") continue;
                    if (CustomBuffPage.Lookup.AttributeName(r.Attribute) != "Level") continue;
                    return r.Value;
                }
            }

            foreach (Event evt in nano.Events.Values)
            {
                if (CustomBuffPage.Lookup.OnName(evt.name) != "OnUse") continue;

                foreach (Function f in evt.Functions)
                {
                    switch (f.function) 
                    {
                        case "UploadNano":
                        case "TeamCastNano":
                        case "AreaCastNano":
                            return MinTargetLevelEx(Find(int.Parse(f.value)));
                        default:
                            break;
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// The first OnUse function that decides the question wins. AreaCastNano gives true, while
        /// UploadNano makes the answer depend entirely on the uploaded item, looked up by the aoid
        /// in its value.
        /// </summary>
        public bool IsAreaCast(NanoData nano)
        {
            foreach (Event evt in nano.Events.Values)
            {
                if (CustomBuffPage.Lookup.OnName(evt.name) != "OnUse") continue;
                foreach (Function f in evt.Functions)
                {
                    switch (f.function)
                    {
                        case "UploadNano":
                            return IsAreaCast(int.Parse(f.value));
                        case "AreaCastNano":
                            return true;
                        default:
                            break;
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Same walk as the NanoData overload, but it loads the item by aoid first.
        /// </summary>
        public bool IsAreaCast(int aoid)
        {
            NanoData nano = Find(aoid);
            foreach (Event evt in nano.Events.Values)
            {
                if (CustomBuffPage.Lookup.OnName(evt.name) != "OnUse") continue;
                foreach (Function f in evt.Functions)
                {
                    switch (f.function)
                    {
                        case "UploadNano":
                            return IsAreaCast(int.Parse(f.value));
                        case "AreaCastNano":
                            return true;
                        default:
                            break;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Mirrors IsAreaCast with TeamCastNano as the deciding function. AreaCastNano is ignored
        /// here.
        /// </summary>
        public bool IsTeamCast(NanoData nano)
        {
            foreach (Event evt in nano.Events.Values)
            {
                if (CustomBuffPage.Lookup.OnName(evt.name) != "OnUse") continue;
                foreach (Function f in evt.Functions)
                {
                    switch (f.function)
                    {
                        case "UploadNano":
                            return IsTeamCast(int.Parse(f.value));
                        case "TeamCastNano":
                            return true;
                        default:
                            break;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Scans every event, not only OnUse ones. As an example, a Modify on Self plus a
        /// TeamCastNano gives true. Meeting an UploadNano returns the uploaded item's answer at
        /// once and discards any flags gathered so far.
        /// </summary>
        public bool IsSelfAndTarget(NanoData nano)
        {
            bool hasSelf = false, hasTarget = false;
            //find all CastNano/Modify on Self and on Target.
            foreach (DictionaryEntry keyValue in nano.Events)
            {
                Event evt = (Event)keyValue.Value;
                foreach(Function f in evt.Functions)
                {
                    switch (f.function)
                    {
                        case "UploadNano":
                            return IsSelfAndTarget(Find(int.Parse(f.value)));
                        case "Modify":
                        case "CastNano":
                            if (f.target == "Target")
                                hasTarget = true;
                            else if (f.target == "Self")
                                hasSelf = true;
                            break;
                        case "TeamCastNano":
                            hasTarget = true;
                            break;
                        default:
                            break;
                    }
                }
            }
            // True only when both a Self effect and a Target effect were seen.
            return hasSelf ? hasTarget : false;
        }

        public bool IsTeamCast(int aoid)
        {
            NanoData nano = Find(aoid);
            foreach (Event evt in nano.Events.Values)
            {
                if (CustomBuffPage.Lookup.OnName(evt.name) != "OnUse") continue;
                foreach (Function f in evt.Functions)
                {
                    switch (f.function)
                    {
                        case "UploadNano":
                            return IsTeamCast(int.Parse(f.value));
                        case "TeamCastNano":
                            return true;
                        default:
                            break;
                    }
                }
            }
            return false;
        }
    }

    /// <summary>
    /// Item values parsed from one XML element. Events holds Event objects and Actions holds Action
    /// objects, each keyed by its integer name.
    /// </summary>
    internal class NanoData {
        private string name;
        private int aoid, nanoline, stackingOrder, ncu;
        private bool pulse;
        public Hashtable Events = new Hashtable();
        public Hashtable Actions = new Hashtable();

        public NanoData(string name, int aoid, int nanoline, int stackingorder, int ncu, bool pulse)
        {
            this.name = name;
            this.aoid = aoid;
            this.nanoline = nanoline;
            this.stackingOrder = stackingorder;
            this.ncu = ncu;
            this.pulse = pulse;
        }

        public string Name { get { return this.name; } }
        public int NCU { get { return this.ncu; } }
        public bool Pulse { get { return this.pulse; } }
        public int AOID { get { return this.aoid; } }

        /// <summary>
        /// Returns false when any requirement on Target has an attribute value that Lookup names
        /// "Human monster". This uses NanoController.Lookup rather than the CustomBuffPage.Lookup
        /// used by NanoDataManager.
        /// </summary>
        public bool IsCastableOnPerson()
        {
            foreach(DictionaryEntry kv in this.Actions)
            {
                Action action = (Action)kv.Value;
                foreach(Requirment r in action.Requirements)
                {
                    string attr = NanoController.Lookup.AttributeName(r.Attribute);
                    string val = NanoController.Lookup.AttributeValue(r.Attribute, r.Value);
                    string target = NanoController.Lookup.OpName(r.Target);
                    if (target == "Target" && val == "Human monster")
                        return false;
                }
            }
            return true;
        }

        /// <summary>
        /// False as soon as any event, whatever its name, contains a Modify aimed at Target. With
        /// no events at all, the result is true.
        /// </summary>
        public bool IsSelfOnly()
        {
            foreach (DictionaryEntry kv in this.Events)
            {
                Event evt = (Event)kv.Value;
                foreach(Function f in evt.Functions)
                {
                    if (f.function == "Modify" && f.target == "Target")
                        return false;
                }
            }
            return true;
        }
    }
    /// <summary>
    /// Its name is an integer code that OnName turns into text such as "OnUse". Functions holds
    /// Function objects in file order.
    /// </summary>
    internal class Event
    {
        public int name;
        public ArrayList Functions = new ArrayList();
    }
    /// <summary>
    /// Raw attribute strings from one child of an event element.
    /// </summary>
    internal class Function
    {
        public string function, target, attribute, value;
    }
    /// <summary>
    /// Inside this namespace the name resolves to this type, not to System.Action. Name is a code
    /// that ActionName maps, for example to "ToUse", and Requirements holds Requirment objects.
    /// </summary>
    internal class Action
    {
        public int Name;
        public ArrayList Requirements = new ArrayList();
    }
    /// <summary>
    /// Integer codes from one child of an action element, which Lookup maps to target, attribute
    /// and value names.
    /// </summary>
    internal class Requirment
    {
        public int Target, Attribute, Value, Operator;
        public string ChildOperator;
    }
}
