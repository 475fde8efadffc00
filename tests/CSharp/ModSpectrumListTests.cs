// Tests of 003 GSMPrepareScrnModSpectrumList (modulation-spectrum list screen), called as a host
// calls it: offsets and powers in dBm, limits from 006 for the given band, device and class.
using System;
using GSMPrepareScrnModSpectrumList;
using VelreFen.GSMPlusPlusTypes.GSMEnum;
using VelreFen.GSMPlusPlusTypes.GSMStructure;
using Xunit;

namespace Tests.CSharp
{
    public class ModSpectrumListTests
    {
        private static SFrameConfiguration Frame()
        {
            var f = new SFrameConfiguration { Slots = new SBurstParameters[8] };
            for (int i = 0; i < 8; i++)
                f.Slots[i] = new SBurstParameters { BurstState = true, BurstType = EBurstType.TCH_SDCCH_PACCH, Modulation = EModulation.GMSK };
            return f;
        }

        private static SScrnModAndTransSpectrumList Run(float[] pos, float[] neg, float[] pPos, float[] pNeg, bool left = true)
        {
            IGSMPrepareScrnModSpectrumList list = new CGSMPrepareScrnModSpectrumList();
            SScrnModAndTransSpectrumList result;
            list.Calculate(EFrequencyBand.EGSM900, EDeviceType.MSNORMAL, EPowerClass.MS4, Frame(), 0, new SMultiCarrierConfig(),
                           left, true, 30f, pos, neg, pPos, pNeg, 3f, out result);
            return result;
        }

        [Fact]
        public void ListScreen_MobileEGSM900()
        {
            float[] pPos = { -10f, -40f }, pNeg = { -12f, -25f };
            var r = Run(new[] { 200000f, 400000f }, new[] { -200000f, -400000f }, pPos, pNeg);

            Assert.Equal(new[] { 200000f, 400000f }, r.OffsetFrequencies);
            Assert.Equal(new[] { -7f, -37f }, r.Upper.Absolute.Values);
            Assert.Equal(new[] { -40f, -70f }, r.Upper.Relative.Values);
            Assert.Equal(new[] { 10f, 10f }, r.Upper.DeltaToLimts);
            Assert.Equal(new[] { true, true }, r.Upper.Relative.LimitCheckPasseds);
            Assert.Equal(new[] { -9f, -22f }, r.Lower.Absolute.Values);
            Assert.Equal(new[] { -42f, -55f }, r.Lower.Relative.Values);
            Assert.Equal(new[] { 12f, -5f }, r.Lower.DeltaToLimts);
            Assert.Equal(new[] { true, false }, r.Lower.Relative.LimitCheckPasseds);
            Assert.Equal(new[] { true, false }, r.Lower.Absolute.LimitCheckPasseds);
            Assert.False(r.LimitCheckPassed);
            // The attenuation is added in place to the caller's arrays.
            Assert.Equal(new[] { -7f, -37f }, pPos);
        }

        // A point with no limit (300 kHz, or a side switched off) keeps NaN delta and passes.
        [Fact]
        public void PointWithoutLimit_IsNotChecked()
        {
            var r = Run(new[] { 300000f }, new[] { -400000f }, new[] { 0f }, new[] { 0f }, left: false);
            Assert.Equal(new[] { 300000f, 400000f }, r.OffsetFrequencies);
            Assert.True(float.IsNaN(r.Upper.DeltaToLimts[0]));
            Assert.True(float.IsNaN(r.Lower.DeltaToLimts[1]));
            Assert.Equal(-30f, r.Lower.Relative.Values[1]);
            Assert.True(r.LimitCheckPassed);
        }

        // Offsets and powers of unequal length: the initialised, empty, passed list.
        [Fact]
        public void LengthMismatch_GivesEmptyList()
        {
            var r = Run(new[] { 200000f, 400000f }, new float[0], new[] { -90f }, new float[0]);
            Assert.Empty(r.OffsetFrequencies);
            Assert.Empty(r.Upper.DeltaToLimts);
            Assert.True(r.LimitCheckPassed);
        }
    }
}
