/*
 * Keeps GrindingStrategy objects keyed by string and moves them to and from XML, giving each read
 * strategy a name if it has none.
 */
using System.Xml;
using LORDATIX.Collections;
using ZaldaTix.Languages;

namespace ZaldaTix.Common.Analyses.Grinding
{
    public sealed class GrindingStrategyCollection : ObservableKeyedCollection<string, GrindingStrategy>
    {
        public void Read(XmlNode aoParentNode)
        {
            // Counter for generated names: names "", "A", "" read in that order become NewStrategy
            // 1, A, NewStrategy 2.
            int liNewStrategy = 1;
            // Notifications stay off for the whole reload, so listeners see no per-item changes.
            this.AllowNotifications = false;
            // Existing items are cleared so the read strategies replace them.
            if(this.Count > 0)
            {
                this.Clear();
            }
            foreach(XmlNode loNode in aoParentNode.SelectNodes("GrindingStrategies/GrindingStrategy"))
            {
                GrindingStrategy loStrategy = new GrindingStrategy();
                loStrategy.Read(loNode);
                if(loStrategy.Name.Length == 0)
                {
                    loStrategy.Name.SetValue($"{Strings.NewStrategy} {liNewStrategy}");
                    liNewStrategy++;
                }
                this.Add(loStrategy);
            }
            this.AllowNotifications = true;
        }

        public void Write(XmlWriter writer)
        {
            // Writes only per-item GrindingStrategy elements; Read looks for them under
            // GrindingStrategies, so that wrapper comes from the caller.
            foreach(GrindingStrategy item in this)
            {
                writer.WriteStartElement("GrindingStrategy");
                item.Write(writer, false);
                writer.WriteEndElement();
            }
        }

        public void SetUnits(UnitInformation aoUnits)
        {
            foreach(GrindingStrategy loStrat in this)
            {
                loStrat.SetUnits(aoUnits);
            }
        }
    }
}
