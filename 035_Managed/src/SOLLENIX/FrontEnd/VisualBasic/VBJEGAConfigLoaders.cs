using SOLLENIX.FrontEnd.Managed;

namespace SOLLENIX.FrontEnd.VisualBasic
{
    /// <summary>Implemented by an object that fills an algorithm configuration and its parameter
    /// database; returns false if the configuration cannot be made.</summary>
    public interface VBJEGAAlgorithmConfigLoader
    {
        bool LoadConfiguration(MAlgorithmConfig config, MParameterDatabase pdb);
    }

    /// <summary>Implemented by an object that fills a problem configuration with the variables,
    /// objectives and constraints of its problem; returns false if it cannot.</summary>
    public interface VBJEGAProblemConfigLoader
    {
        bool LoadConfiguration(MProblemConfig config);
    }
}
