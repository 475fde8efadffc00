/*
 * Builds a screen-ready modulation-spectrum result list from the measured power at positive and
 * negative offset frequencies, and checks each value against standard limits. Calculate is the
 * public entry; it clears the output and hands everything to DSPRun. DSPRun applies the external
 * attenuation, gets limits from CGSMModSpectrumLimitGenerator and indexes them by frequency
 * offset, joins the two frequency lists, and writes each measured value through SpecUtil. It then
 * compares each value with its limit and sets the overall status. The limit fields are rebuilt on
 * every call, so they only hold the state of the latest calculation.
 */
using VelreFen.GSMPlusPlusTypes.GSMEnum;
using VelreFen.GSMPlusPlusTypes.GSMStructure;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using GSMModSpectrumLimitGenerator;
using Microsoft.VisualBasic;
using VelreFen.BELLERIX.Math;

namespace GSMPrepareScrnModSpectrumList
{
    /// <summary>
    /// Converts the powers from the data at the frequencies into a ModSpectrumPowerList
    /// </summary>
    public class CGSMPrepareScrnModSpectrumList : IGSMPrepareScrnModSpectrumList
    {
        /// <summary>
        /// Created anew on each DSPRun call.
        /// </summary>
        private GSMModSpectrumLimitGenerator.CGSMModSpectrumLimitGenerator LimitGen;
        /// <summary>
        /// Filled by the limit generator's out parameter; each atom's FrequencyOffset becomes its
        /// key in LimitDictionary.
        /// </summary>
        private SModTransSpectrumAtom[] Limits;
        /// <summary>
        /// Keys are float offsets compared by exact equality, so a result offset that differs from
        /// a limit offset by any rounding finds no limit and stays unchecked.
        /// </summary>
        private Dictionary<float, SModTransSpectrumAtom> LimitDictionary;
        /// <summary>
        /// constructor
        /// </summary>
        public CGSMPrepareScrnModSpectrumList()
        {
            // Starts empty so Limits is non-null before the first Calculate.
            this.Limits = new SModTransSpectrumAtom[0];
        }
        /// <summary>
        /// DSP main method
        /// </summary>
        private void DSPRun(
            EFrequencyBand FrequencyBand, 
            EDeviceType DeviceType, 
            EPowerClass PowerClass, 
            SFrameConfiguration FrameConfiguration, 
            int MeasureSlot, 
            SMultiCarrierConfig MultiCarrierConfig, 
            bool EnableLeftLimit, 
            bool EnableRightLimit, 
            float ModSpectrumRefPower, 
            float[] PositiveOffsetFrequencies, 
            float[] NegativeOffsetFrequencies, 
            float[] ModSpectrumPowerPositiveFrequencies, 
            float[] ModSpectrumPowerNegativeFrequencies,
            float ExternalAttenuation, 
            ref SScrnModAndTransSpectrumList ScrnModSpectrumList)
        {
            //initialize all output parameters
            SpecUtil.InitReturnValueScrnModSpectrumList(ref ScrnModSpectrumList);

            //Error handling
            if (PositiveOffsetFrequencies.Length != ModSpectrumPowerPositiveFrequencies.Length)
            {
                // The output was already initialized above, so a length mismatch returns that
                // initialized list with no measured values.
                return;
            }

            if (NegativeOffsetFrequencies.Length != ModSpectrumPowerNegativeFrequencies.Length)
            {
                return;
            }

            // The reference power is corrected before it goes to the limit generator and
            // WriteMeasValue. For example, -10 dBm with 3 dB attenuation becomes -7 dBm.
            ModSpectrumRefPower = ModSpectrumRefPower + ExternalAttenuation;

            //add Path Loss
            Vector.AddC_I(ref ModSpectrumPowerPositiveFrequencies, (float)ExternalAttenuation);
            // Both power arrays get the same attenuation offset, so they stay consistent with the
            // corrected reference power.
            Vector.AddC_I(ref ModSpectrumPowerNegativeFrequencies, (float)ExternalAttenuation);

            LimitGen = new GSMModSpectrumLimitGenerator.CGSMModSpectrumLimitGenerator();
            // A duplicate FrequencyOffset in Limits makes Dictionary.Add throw ArgumentException.
            LimitDictionary = new Dictionary<float, SModTransSpectrumAtom>();

            //Get the measuring limits
            LimitGen.Calculate(FrequencyBand, DeviceType, PowerClass, MultiCarrierConfig, FrameConfiguration, MeasureSlot, ModSpectrumRefPower, true, GSMConstants.ModSweepCountForStdDefine50, GSMConstants.ModSweepCountForStdDefine200, false, EnableLeftLimit, EnableRightLimit, out Limits);
            foreach (SModTransSpectrumAtom Atom in Limits)
            {
                LimitDictionary.Add(Atom.FrequencyOffset, Atom);
            }

            //Working variables
            SpecUtil.sInputFrequency[] CombinedFrequencies = new SpecUtil.sInputFrequency[0];
            Int32 LastIndex;

            // The output offset axis comes from this joined list, not from either input array
            // alone.
            CombinedFrequencies = SpecUtil.BuildJoinedFrequencyList(ref PositiveOffsetFrequencies, ref NegativeOffsetFrequencies);
            //Updating results record
            LastIndex = CombinedFrequencies.GetUpperBound(0);
            // LastIndex is an upper bound (count minus one), not a count; an empty joined list
            // gives -1.
            SpecUtil.ReDimScrnModSpectrumList(ref ScrnModSpectrumList, LastIndex);

            //generating a joined frequency list from positive and negative frequencies
            for (int I = 0; I <= CombinedFrequencies.GetUpperBound(0); I++)
            {
                ScrnModSpectrumList.OffsetFrequencies[I] = (float)CombinedFrequencies[I].Frequency;
            }
            //Done creating joined frequency point list

            //filling positive frequencies
            for (int I = 0; I <= PositiveOffsetFrequencies.GetUpperBound(0); I++)
            {
                // WriteMeasValue places each value by its frequency, so the write order does not
                // matter.
                SpecUtil.WriteMeasValue(ref ScrnModSpectrumList, PositiveOffsetFrequencies[I], ModSpectrumPowerPositiveFrequencies[I], ModSpectrumRefPower);
            }

            //filling negative frequencies
            for (int I = 0; I <= NegativeOffsetFrequencies.GetUpperBound(0); I++)
            {
                SpecUtil.WriteMeasValue(ref ScrnModSpectrumList, NegativeOffsetFrequencies[I], ModSpectrumPowerNegativeFrequencies[I], ModSpectrumRefPower);
            }

            // Entries whose relative value is NaN are skipped and keep the delta and pass flags
            // set at initialization.
            for (UInt32 I = 0; I <= ScrnModSpectrumList.OffsetFrequencies.GetUpperBound(0); I++)
            {
                //upper limit
                if (!Single.IsNaN(ScrnModSpectrumList.Upper.Relative.Values[I]))
                {
                    if (this.LimitDictionary.ContainsKey(ScrnModSpectrumList.OffsetFrequencies[I]))
                    {
                        SModTransSpectrumAtom TempAtom = this.LimitDictionary[ScrnModSpectrumList.OffsetFrequencies[I]];
                        // A positive delta means headroom. For example, a limit of -30 and a value
                        // of -35 give 5, which passes; a value of -28 gives -2, which fails.
                        ScrnModSpectrumList.Upper.DeltaToLimts[I] = TempAtom.Limit - ScrnModSpectrumList.Upper.Relative.Values[I];
                        // The check passes when the delta is zero or more. A NaN delta is not less
                        // than zero, so it also passes. IIf returns object, hence the Convert.
                        ScrnModSpectrumList.Upper.Relative.LimitCheckPasseds[I] = Convert.ToBoolean(Interaction.IIf(ScrnModSpectrumList.Upper.DeltaToLimts[I] < 0, false, true));
                        // The absolute flag copies the relative result; no separate check is made
                        // against an absolute limit.
                        ScrnModSpectrumList.Upper.Absolute.LimitCheckPasseds[I] = ScrnModSpectrumList.Upper.Relative.LimitCheckPasseds[I];
                    }
                }
                //lower limit
                if (!Single.IsNaN(ScrnModSpectrumList.Lower.Relative.Values[I]))
                {
                    // The lower side looks up the negated offset. An entry at offset 200e3 uses
                    // the limit stored at -200e3.
                    if (this.LimitDictionary.ContainsKey(-ScrnModSpectrumList.OffsetFrequencies[I]))
                    {
                        SModTransSpectrumAtom TempAtom = this.LimitDictionary[-ScrnModSpectrumList.OffsetFrequencies[I]];
                        ScrnModSpectrumList.Lower.DeltaToLimts[I] = TempAtom.Limit - ScrnModSpectrumList.Lower.Relative.Values[I];
                        ScrnModSpectrumList.Lower.Relative.LimitCheckPasseds[I] = Convert.ToBoolean(Interaction.IIf(ScrnModSpectrumList.Lower.DeltaToLimts[I] < 0, false, true));
                        ScrnModSpectrumList.Lower.Absolute.LimitCheckPasseds[I] = ScrnModSpectrumList.Lower.Relative.LimitCheckPasseds[I];
                    }
                }
            }
            // Must run after all per-point flags are set, since it sums them into the overall
            // status.
            SpecUtil.SetGlobalLimitStatus(ref ScrnModSpectrumList);
            //Done updating global results values
        }

        /// <summary>
        /// DSP main method
        /// </summary>
        public void Calculate(
            [In]EFrequencyBand FrequencyBand,
            [In]EDeviceType DeviceType,
            [In]EPowerClass PowerClass,
            [In]SFrameConfiguration FrameConfiguration,
            [In]Int32 MeasureSlot,
            [In]SMultiCarrierConfig MultiCarrierConfig,
            [In]Boolean EnableLeftLimit,
            [In]Boolean EnableRightLimit,
            [In]Single ModSpectrumRefPower,
            [In]Single[] PositiveOffsetFrequencies,
            [In]Single[] NegativeOffsetFrequencies,
            [In]Single[] ModSpectrumPowerPositiveFrequencies,
            [In]Single[] ModSpectrumPowerNegativeFrequencies,
            [In]Single ExternalAttenuation,
            out SScrnModAndTransSpectrumList ScrnModSpectrumList)
        {
            // An out parameter must be assigned before it can be passed by ref to DSPRun.
            ScrnModSpectrumList = default(SScrnModAndTransSpectrumList);
            DSPRun(FrequencyBand, DeviceType, PowerClass, FrameConfiguration, MeasureSlot, MultiCarrierConfig, EnableLeftLimit, EnableRightLimit, ModSpectrumRefPower, PositiveOffsetFrequencies, NegativeOffsetFrequencies, ModSpectrumPowerPositiveFrequencies, ModSpectrumPowerNegativeFrequencies, ExternalAttenuation, ref ScrnModSpectrumList);
        }
    }
}
