using System;
using System.Globalization;
using System.IO;
using System.Text;
using Common.Databinding;

namespace MDT.PRM
{
    /// <summary>
    /// The output half of the main-file maker: it writes a probability density into the main
    /// file through the file's writer.
    /// </summary>
    public partial class MainFileMaker
    {
        /// <summary>
        /// Writes a probability density as one bracketed line of the main file: each value of
        /// the collection scaled by iMult. Nothing is written while no main file is open.
        /// </summary>
        private unsafe void assign_pdf(IListWithUndo<double> col, uint iMult, std.ofstream* file)
        {
            if (file == null || col == null) return;
            TextWriter writer = Module1.SlotTarget(file->writer) as TextWriter;
            if (writer == null) return;
            StringBuilder line = new StringBuilder("pdf=[");
            bool first = true;
            foreach (double value in col)
            {
                if (!first) line.Append(' ');
                line.Append((value * iMult).ToString("R", CultureInfo.InvariantCulture));
                first = false;
            }
            line.Append(']');
            writer.WriteLine(line.ToString());
        }
    }

    /// <summary>The random integers the native growable arrays hand out.</summary>
    internal static class GrowableArray
    {
        private static readonly Random s_random = new Random();

        /// <summary>A random integer over the whole range of int.</summary>
        internal static int rand_int()
        {
            lock (s_random)
            {
                return s_random.Next(int.MinValue, int.MaxValue);
            }
        }
    }
}
