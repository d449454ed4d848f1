using System.Collections.Generic;

namespace C1.Chart.Annotation
{
	/// <summary>
	/// Specifies how the location of an annotation is read.
	/// </summary>
	public enum AnnotationAttachment
	{
		/// <summary>The location is in pixels of the chart.</summary>
		Absolute,
		/// <summary>The annotation is tied to a point of a series; the location is a pixel offset.</summary>
		DataIndex,
		/// <summary>The location is in data values of the series axes.</summary>
		DataCoordinate,
		/// <summary>The location is a fraction of the plot area (0 to 1).</summary>
		Relative
	}

	/// <summary>
	/// An annotation of a chart.
	/// </summary>
	public interface IAnnotationBase
	{
		AnnotationAttachment Attachment { get; }

		_Point Location { get; }

		int SeriesIndex { get; }

		int PointIndex { get; }

		/// <summary>
		/// Gets the style of the annotation (null) or of its text ("Content").
		/// </summary>
		_Style GetStyle(string name);
	}

	/// <summary>
	/// The annotations drawn over a chart.
	/// </summary>
	public interface IAnnotationLayer
	{
		IEnumerable<IAnnotationBase> Annotations { get; }
	}

	/// <summary>
	/// A text annotation.
	/// </summary>
	public interface IText : IAnnotationBase
	{
		string Content { get; }

		AnnotationPosition Position { get; }

		double Angle { get; }
	}

	/// <summary>
	/// A shape annotation with a text inside.
	/// </summary>
	public interface IShape : IAnnotationBase
	{
		string Content { get; }

		AnnotationPosition Position { get; }

		_Size GetSize();
	}

	/// <summary>
	/// An ellipse annotation.
	/// </summary>
	public interface IEllipse : IShape
	{
		double Width { get; }

		double Height { get; }
	}

	/// <summary>
	/// A circle annotation.
	/// </summary>
	public interface ICircle : IShape
	{
		double Radius { get; }
	}

	/// <summary>
	/// A rectangle annotation.
	/// </summary>
	public interface IRectangle : IShape
	{
		double Width { get; }

		double Height { get; }
	}

	/// <summary>
	/// A square annotation.
	/// </summary>
	public interface ISquare : IShape
	{
		double Length { get; }
	}

	/// <summary>
	/// A polygon annotation.
	/// </summary>
	public interface IPolygon : IAnnotationBase
	{
		string Content { get; }

		IList<_Point> Points { get; }

		_Point? ContentCenter { get; }

		_Size GetSize();
	}

	/// <summary>
	/// A line annotation.
	/// </summary>
	public interface ILine : IAnnotationBase
	{
		string Content { get; }

		_Point Start { get; }

		_Point End { get; }
	}

	/// <summary>
	/// An image annotation.
	/// </summary>
	public interface IImage : IAnnotationBase
	{
		object SourceImage { get; }

		AnnotationPosition Position { get; }

		_Size GetSize();
	}
}
