/*
 * Snapshots a data source as one column per binding. String columns go into Strings; every other
 * kind goes into Values as doubles and is tagged with the kind's name. Child collections under
 * childItemsPath are captured recursively, aligned with their parent items by index. ToRecords
 * rebuilds one ExpandoObject per row from these columns and attaches the children under the same
 * path.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Dynamic;

namespace C1.Chart.Serialization
{
    [System.Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DataContract]
    public class DataSourceModel
    {
        [DataMember]
        public List<DataPropertyModel> Properties { get; set; } = new List<DataPropertyModel>();

        public DataSourceModel()
        {
        }

        public DataSourceModel(object dataSource, List<string> bindings, string childItemsPath = null)
        {
            // Duplicate bindings are not filtered, so each one adds its own column.
            foreach (var binding in bindings)
            {
                var kind = dataSource.GetPropKind(binding);
                if (kind == DataValueType.String)
                {
                    Properties.Add(new DataPropertyModel()
                    {
                        Name = binding,
                        Type = "String",
                        Strings = dataSource.GetPropValues(binding)
                    });
                }
                else
                {
                    Properties.Add(new DataPropertyModel()
                    {
                        Name = binding,
                        Type = kind.ToString(),
                        Values = dataSource.GetArray(binding)
                    });
                }
            }

            if (!string.IsNullOrEmpty(childItemsPath))
            {
                var childs = new List<DataSourceModel>();
                var childien = dataSource.GetChilds(childItemsPath);
                // Null children are kept as null entries so that list positions still match parent
                // items. Childs stays null unless at least one child exists.
                var isChildsExist = false;

                foreach (var child in childien)
                {
                    if (child != null)
                    {
                        childs.Add(new DataSourceModel(child, bindings, childItemsPath));
                        isChildsExist = true;
                    }
                    else
                    {
                        childs.Add(null);
                    }
                }

                if (isChildsExist)
                {
                    Childs = childs;
                }
            }
        }

        [DataMember]
        public List<DataSourceModel> Childs { get; set; }

        internal List<object> ToRecords(string childItemsPath = null)
        {
            List<object> infos = new List<object>();
            // The first property's Length sets the row count, so Properties must hold at least one
            // column, and every other column needs that many entries. For example, A Number [1,2]
            // with B String ["p","q"] yields {A=1,B="p"} and {A=2,B="q"}.
            for (var i = 0; i < Properties[0].Length; i++)
            {
                ExpandoObject eo = new ExpandoObject();
                IDictionary<string, object> data = eo;
                foreach (var prop in Properties)
                {
                    if (prop.Type == "Number")
                    {
                        data.Add(prop.Name, prop.Values[i]);
                    }
                    else if (prop.Type == "Date")
                    {
                        // Dates are stored as OLE automation doubles and converted back here.
                        data.Add(prop.Name, System.DateTime.FromOADate(prop.Values[i]));
                    }
                    else
                    {
                        // Any Type other than "Number" or "Date" is read from Strings.
                        data.Add(prop.Name, prop.Strings[i]);
                    }
                }
                // Children are attached only when a childItemsPath is passed, and row i receives
                // Childs[i].
                if (Childs != null && i < Childs.Count && Childs[i] != null && !string.IsNullOrEmpty(childItemsPath))
                {
                    data.Add(childItemsPath, Childs[i].ToRecords(childItemsPath));
                }
                infos.Add(eo);
            }

            return infos;
        }
    }

    [System.Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DataContract]
    public class DataPropertyModel
    {
        [DataMember]
        public string Name { get; set; }
        [DataMember]
        public string Type { get; set; }
        [DataMember]
        public double[] Values { get; set; }
        [DataMember]
        public string[] Strings { get; set; }

        /// <summary>
        /// Values take priority over Strings; the length is 0 when neither is set.
        /// </summary>
        public int Length
        {
            get
            {
                if (Values == null)
                {
                    if (Strings == null)
                    {
                        return 0;
                    }
                    return Strings.Length;
                }
                return Values.Length;
            }
        }
    }
}
