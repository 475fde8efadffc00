using System;
using System.Runtime.InteropServices;
using VelreFen.GSMPlusPlusTypes.GSMEnum;
using VelreFen.GSMPlusPlusTypes.GSMStructure;

namespace GSMPrepareScrnModSpectrumList
{
    /// <summary>
    /// Implementations must return a fully initialized list even when the inputs are rejected, so
    /// callers can read it without checking.
    /// </summary>
    public interface IGSMPrepareScrnModSpectrumList
    {
        /// <summary>
        /// Calculates the ScrnModSpectrumList out the input frequencies and the corresponding powers and limits
        /// </summary>
        /// <param name="FrequencyBand">Frequency band</param>
        /// <param name="DeviceType">Type of device</param>
        /// <param name="PowerClass">Power class</param>
        /// <param name="FrameConfiguration">Base station frame configuration</param>
        /// <param name="MeasureSlot">Slot for measurement</param>
        /// <param name="MultiCarrierConfig">Multicarrier config structure</param>
        /// <param name="EnableLeftLimit">True: Left side is shown</param>
        /// <param name="EnableRightLimit">True: Right side is shown</param>
        /// <param name="ModSpectrumRefPower">Modulation spectrum reference level</param>
        /// <param name="PositiveOffsetFrequencies">Positive frequencies. WARNING: Must have the same size as PositiveOffsetPowers</param>
        /// <param name="NegativeOffsetFrequencies">Negative frequencies. WARNING: Must have the same size as NegativeOffsetPowers</param>
        /// <param name="ModSpectrumPowerPositiveFrequencies">Positive powers. WARNING: Must have the same size as PositiveOffsetFrequencies</param>
        /// <param name="ModSpectrumPowerNegativeFrequencies">Negative powers. WARNING: Must have the same size as NegativeOffsetFrequencies</param>
        /// <param name="ExternalAttenuation">Path gain in dB. Will be added to reference power and inputs</param>
        /// <param name="ScrnModSpectrumList">Return. Matches the external definition</param>
        void Calculate(
            [In]EFrequencyBand FrequencyBand,
            [In]EDeviceType DeviceType,
            [In]EPowerClass PowerClass,
            [In]SFrameConfiguration FrameConfiguration,
            [In]Int32 MeasureSlot,
            [In]SMultiCarrierConfig MultiCarrierConfig,
            [In]bool EnableLeftLimit,
            [In]bool EnableRightLimit,
            [In]float ModSpectrumRefPower,
            [In]float[] PositiveOffsetFrequencies,
            [In]float[] NegativeOffsetFrequencies,
            [In]float[] ModSpectrumPowerPositiveFrequencies,
            [In]float[] ModSpectrumPowerNegativeFrequencies,
            [In]float ExternalAttenuation,
            out SScrnModAndTransSpectrumList ScrnModSpectrumList);
    }
}
