using System;
using VelreFen.GSMPlusPlusTypes.GSMEnum;

/// <summary>
/// Holds general constants for the GSM Notebook
/// </summary>
class GSMConstants
{
    /// <summary>
    /// Base symbol rate
    /// </summary>
    public const Single BaseSRate = 1625000;
    /// <summary>
    /// Spectrum result points
    /// </summary>
    public const Int32 FSPSweepPoints = 512;
    /// <summary>
    /// Outer limit on the frequency axis (theoretical boundary)
    /// </summary>
    public const Double FreqAxisOuterLimits = 1.8e6;
    /// <summary>
    /// Modulation spectrum RBW
    /// </summary>
    public const Double ModRBW_30k = (double)(30e3);
    /// <summary>
    /// Modulation spectrum RBW
    /// </summary>
    public const Double ModRBW_100k = (double)(100e3);
    /// <summary>
    /// Transient spectrum RBW
    /// </summary>
    public const Double TransRBW = (double)(30e3);
    /// <summary>
    /// Transient spectrum sweep count
    /// </summary>
    public const Int32 TransSweepCount = 200;
    /// <summary>
    /// SystemDefinition defined sweep count for the modulation spectrum
    /// </summary>
    public const Int32 ModSweepCountForStdDefine50 = 50;
    /// <summary>
    /// SystemDefinition defined sweep count for the modulation spectrum
    /// </summary>
    public const Int32 ModSweepCountForStdDefine200 = 200;

    /// <summary>
    /// Returns the impedance in ohms.
    /// SystemConfiguration:=BSE INPUT IMP
    /// </summary>
    public static Double Impedance()
    {
        // Fixed 50 ohms, the same value the overloaded version uses as its fallback.
        return 50;
    }
    
    /// <summary>
    /// Returns the impedance in ohms
    /// </summary>
    public static Double Impedance(EInputImpedance ImpedanceValue)
    {
        // Unknown enum values fall back to 50 ohms rather than throwing.
        switch (ImpedanceValue)
        {
            case EInputImpedance._1000Ohm:
                return 1000;
            case EInputImpedance._10E5Ohm:
                return 1000000;
            case EInputImpedance._50Ohm:
                return 50;
            case EInputImpedance._75Ohm:
                return 75;
            default:
                return 50;
        }
    }
}
