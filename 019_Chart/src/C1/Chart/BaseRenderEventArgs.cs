using System.ComponentModel;

namespace C1.Chart
{
    /// <summary>
	/// Provides data for the drawing events.
	/// </summary>
    public class BaseRenderEventArgs : CancelEventArgs
    {
		/// <summary>
		/// Handlers can set Cancel, inherited from CancelEventArgs, to signal that default drawing
		/// should be skipped.
		/// </summary>
		private IRenderEngine _engine;
    	/// <summary>
		/// Initializes a new instance of the BaseRenderEventArgs class.
		/// </summary>
		public BaseRenderEventArgs(IRenderEngine engine)
		{
			_engine = engine;
		}

		/// <summary>
    	/// Gets the IRenderEngine object.
		/// </summary>
		public IRenderEngine Engine
		{
			get { return _engine; }
		}
    }
}
