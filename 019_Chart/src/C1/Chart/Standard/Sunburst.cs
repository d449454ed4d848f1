using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents the Sunburst Chart control.
	/// </summary>
	public class Sunburst : FlexPie, ISunburst
	{
		private SunburstRenderer _renderer;

		private List<string> _treeLabels;
		private List<string> _labels;
		private List<double> _values;
		/// <summary>
		/// Initializes a new instance of the <see cref="Sunburst"/> class.
		/// </summary>
		public Sunburst()
		{
			// The renderer must exist before anything calls Bind or the item lookups.
			_renderer = new SunburstRenderer(this);
			((IMetricProvider)this).SetMetric("CustomPalette", 0);
		}

		internal SunburstRenderer Renderer
		{
			get
			{
				return _renderer;
			}
		}

		/// <summary>
		/// Gets or sets a string containing the name of the navigation property to bind to child items collection.
		/// </summary>
		public string ChildItemsPath { get; set; }

		string[] IPieChart.GetLegendLabels()
		{
			// Data is bound lazily, so the first read after a change triggers Bind.
			if (dirty)
			{
				Bind();
			}
			// The lists stay null until a bind with complete inputs has run, so these methods can
			// return null.
			return _labels?.ToArray();
		}

		double[] IPieChart.GetValues()
		{
			if (dirty)
			{
				Bind();
			}
			return _values?.ToArray();
		}

		string[] IPieChart.GetNames()
		{
			if (dirty)
			{
				Bind();
			}
			return _treeLabels?.ToArray();
		}

		/// <summary>
		/// Gets the item with the specified index in the data source.
		/// </summary>
		/// <param name="index">The index.</param>
		/// <returns>A source item.</returns>
		object IPieChart.GetItem(int index)
		{
			return _renderer.GetItem(ChildItemsPath, index);
		}

		TreeItem ISunburst.GetTreeItem(int index)
		{
			return _renderer.GetTreeItem(index);
		}

		protected override void Bind()
		{
			var bindingName = Binding;
			var nameBindingName = BindingName;
			// A collection of slices binds through fixed property names, replacing the configured
			// bindings.
			if (DataSource is IEnumerable<FlexPieSlice>)
			{
				bindingName = "Value";
				nameBindingName = "Name";
			}

			// When an input is missing the lists are left as they were, yet the data is still
			// marked clean.
			if (DataSource != null && bindingName != null && nameBindingName != null)
			{
				_renderer.PrepareHierarchicalItems(DataSource, bindingName, nameBindingName, ChildItemsPath,
					out _treeLabels, out _labels, out _values);
			}
			dirty = false;
		}
	}
}
