/*
 * Extension methods that turn a chart into XML and load XML back into a chart. Each direction
 * picks a model class by testing the chart's interfaces in a fixed order. It then builds or reads
 * that model with XmlSerializer and hands it to the model's constructor or static Load. A chart
 * matching none of the tested interfaces yields null from SerializeToXml and is left untouched by
 * DeserializeFromXml.
 */
using System.Runtime.Serialization.Json;
using System.Xml.Serialization;

namespace C1.Chart.Serialization
{
    public static class Serializer
    {
        public static string SerializeToXml(this IChartBase chart, bool serializeData = true)
        {
            // Order matters: radar is tested before IChart, and sunburst before IPieChart. A chart
            // that matches both interfaces of a pair gets the model of the earlier test.
            if (chart is IRadarChart radarChart)
            {
                return SerializeObjectToXml(new RadarModel(radarChart, serializeData));
            }
            if (chart is IChart statChart)
            {
                return SerializeObjectToXml(new ChartModel(statChart, serializeData));
            }
            if (chart is ISunburst sunburst)
            {
                return SerializeObjectToXml(new SunburstModel(sunburst, serializeData));
            }
            if (chart is IPieChart pieChart)
            {
                return SerializeObjectToXml(new PieModel(pieChart, serializeData));
            }
            if (chart is ITreeMap treeMap)
            {
                return SerializeObjectToXml(new TreeMapModel(treeMap, serializeData));
            }
            return null;
        }

        public static void DeserializeFromXml(this IChartBase chart, string xml)
        {
            // The tests follow the same order as SerializeToXml. A given chart therefore reads its
            // XML back as the same model type it was written with.
            if (chart is IRadarChart radarChart)
            {
                RadarModel model = DeserializeXmlToObject<RadarModel>(xml);
                RadarModel.Load(radarChart, model);
                return;
            }
            if (chart is IChart statChart)
            {
                LoadStatChart(statChart, xml);
                return;
            }
            if (chart is ISunburst sunburst)
            {
                var model = DeserializeXmlToObject<SunburstModel>(xml);
                SunburstModel.Load(sunburst, model);
                return;
            }
            if (chart is IPieChart pieChart)
            {
                LoadPieChart(pieChart, xml);
                return;
            }
            if (chart is ITreeMap treeMap)
            {
                var model = DeserializeXmlToObject<TreeMapModel>(xml);
                TreeMapModel.Load(treeMap, model);
                return;
            }
        }

        /// <summary>
        /// Serializes with the runtime type of value, so members of the concrete model class, such
        /// as SunburstModel's ChildItemsPath, are included.
        /// </summary>
        private static string SerializeObjectToXml(object value)
        {
            string xml = null;
            using (var writer = new System.IO.StringWriter())
            {
                XmlSerializer serializer = new XmlSerializer(value.GetType());
                serializer.Serialize(writer, value);
                xml = writer.ToString();
            }
            return xml;
        }

        /// <summary>
        /// XmlSerializer throws InvalidOperationException if the XML does not describe a T. A null
        /// xml fails in the StringReader constructor with ArgumentNullException.
        /// </summary>
        private static T DeserializeXmlToObject<T>(string xml)
        {
            var deSerializer = new XmlSerializer(typeof(T));
            var reader = new System.IO.StringReader(xml);
            return (T)deSerializer.Deserialize(reader);
        }

        private static void LoadStatChart(IChart chart, string xml)
        {
            var model = DeserializeXmlToObject<ChartModel>(xml);
            ChartModel.Load(chart, model);
        }

        private static void LoadPieChart(IPieChart chart, string xml)
        {
            var model = DeserializeXmlToObject<PieModel>(xml);
            PieModel.Load(chart, model);
        }
    }
}
