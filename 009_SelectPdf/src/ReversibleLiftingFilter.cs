/*
 * Runs a reversible integer lifting filter over strided sample lines and reports its fixed
 * geometry to BufferProcessor through the overridden queries. MixSamples and UnmixSamples each
 * write an interleaved result into pulses with stride kStep: even slots sit at firstPulse plus
 * multiples of 2·kStep, and odd slots sit one kStep after them. Each method fills one parity
 * first, then derives the other parity from the values it has just written.
 */
using System;

internal sealed class ReversibleLiftingFilter : BufferProcessor {

    [System.Runtime.CompilerServices.SpecialName]
    public override Int32 HighPassSupport() {
        return 2;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override Int32 LowPassSupport() {
        return 2;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override Int32 LowPassOffset() {
        return 1;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override Int32 HighPassOffset() {
        return 1;
    }
    
    [System.Runtime.CompilerServices.SpecialName]
    public override Int32 StepCount() {
        return 1;
    }
    
    [System.Runtime.CompilerServices.SpecialName]
    public override Int32 Overlap() {
        return 1;
    }
    
    [System.Runtime.CompilerServices.SpecialName]
    public override Int32 Extension() {
        return 2;
    }
    
    [System.Runtime.CompilerServices.SpecialName]
    public override Int32 Padding() {
        return 2;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override Int32 Kind() {
        return LayoutLevel.Reversible;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override Boolean IsReversible() {
        return true;
    }


    public override void MixSamples(
        Int32[] in_line,
        Int32   first,
        Int32   start,
        Int32   step,
        Int32[] ext,
        Int32   firstExt,
        Int32   lengthExt,
        Int32   stepExt,
        Int32[] pulses,
        Int32   firstPulse,
        Int32   kStep
    ) {
        int k, kExt, kPulses;
        int end = start + lengthExt;
        int doubleKStep = 2 * kStep;

        k = first;
        kExt = firstExt;
        kPulses = firstPulse;
        // A single sample is copied; otherwise the first even slot has only a right ext neighbour.
        // Example with end 2, in_line 5 and ext 3: the even slot becomes 5 - ((3+1)>>1) = 3, then
        // the last-odd branch below gives 3 + 3 = 6.
        if (end > 1) {
            pulses[kPulses] = in_line[k] - ((ext[kExt] + 1) >> 1);
        } else {
            pulses[kPulses] = in_line[k];
        }

        // Even indices
        k += step;
        kExt += stepExt;
        kPulses += doubleKStep;
        for(int n = 2; n < end - 1; n += 2) {
            pulses[kPulses] = in_line[k] -
                ((ext[kExt - stepExt] + ext[kExt] + 2) >> 2);
            k += step;
            kExt += stepExt;
            kPulses += doubleKStep;
        }
        // An odd end leaves the last even slot with only a left ext neighbour, which is counted
        // twice in place of the missing one.
        if (end % 2 == 1 && end > 2) {
            pulses[kPulses] = in_line[k] -
                ((2 * ext[kExt - stepExt] + 2) >> 2);
        }

        // Odd indices
        kExt = firstExt;
        kPulses = firstPulse + kStep;
        // This pass reads the even slots on both sides, so it must run after the even pass.
        for(int n = 1; n < end - 1; n += 2) {
             pulses[kPulses] = ext[kExt] +
                ((pulses[kPulses - kStep] + pulses[kPulses + kStep]) >> 1);
            kExt += stepExt;
            kPulses += doubleKStep;
        }
        // With an even end, the last odd slot has no right even neighbour and adds only the left
        // one.
        if (end % 2 == 0 && end > 1) {
            pulses[kPulses] = ext[kExt] + pulses[kPulses - kStep];
        }
    }


    public override void UnmixSamples(
        Int32[] in_line,
        Int32   first,
        Int32   start,
        Int32   step,
        Int32[] ext,
        Int32   firstExt,
        Int32   lengthExt,
        Int32   stepExt,
        Int32[] pulses,
        Int32   firstPulse,
        Int32   kStep
    ) {
        int k, kExt, kPulses;
        // The parities swap roles here: odd slots come first, from in_line and pairs of ext
        // values, then even slots are built from ext and the odd results.
        int end = start + lengthExt;
        int doubleKStep = 2 * kStep;

        // odd
        k = first;
        kExt = firstExt;
        kPulses = firstPulse + kStep;
        for(int n = 1; n < end - 1; n += 2) {
            pulses[kPulses] = in_line[k] -
                ((ext[kExt] + ext[kExt + stepExt] + 2) >> 2);
            k += step;
            kExt += stepExt;
            kPulses += doubleKStep;
        }
        if (end > 1 && end % 2 == 0) {
            pulses[kPulses] = in_line[k] - ((2 * ext[kExt] + 2) >> 2);
        }

        // even
        kExt = firstExt;
        kPulses = firstPulse;
        // The first even slot has only a right odd neighbour. With a single sample it becomes ext
        // shifted right by one, so 7 gives 3.
        if (end > 1) {
            pulses[kPulses] = ext[kExt] + pulses[kPulses + kStep];
        } else {
            pulses[kPulses] = ext[kExt] >> 1;
        }
        kExt += stepExt;
        kPulses += doubleKStep;
        for(int n = 2; n < end - 1; n += 2) { // n is the even value
            pulses[kPulses] = ext[kExt] +
                ((pulses[kPulses - kStep] + pulses[kPulses + kStep]) >> 1);
            kExt += stepExt;
            kPulses += doubleKStep;
        }
        if (end % 2 == 1 && end > 1) {
            pulses[kPulses] = ext[kExt] + pulses[kPulses - kStep];
        }
    }

    public override Boolean CanFilter(
        Int32 height,
        Int32 width,
        Int32 parity
    ) {
        // Odd parity needs two samples in each direction, while even parity needs two rows and one
        // column, so a region 2 high and 1 wide passes only with even parity.
        if (parity % 2 != 0) {
            return height >= 2 && width >= 2;
        }
        if (height < 2) {
            return false;
        }
        if (width < 1) {
            return false;
        }
        return true;
    }

    public override String ToString() {
        return StringResolver.Decode(-75931198);
    }
}
