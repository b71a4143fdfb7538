/// <summary>
/// Runs the 9/7 wavelet filter in floating point as lifting steps over interleaved samples, which
/// is why IsReversible returns false. TransferBuffers places scaled low samples at even output
/// positions and scaled high samples at odd ones, then runs passes that alternately update odd and
/// even positions from their two neighbours. MixBuffers builds the opposite layout, low at odd and
/// high at even, and first rescales lowData and highData in place, so its inputs change. At either
/// end a missing neighbour is covered by doubling the weight of the other: 0.88701373 is twice
/// 0.44350687. IsSupportedRegion needs two low samples and one high for an even start, and two of
/// each otherwise.
/// </summary>
internal sealed class Dwt97Transform : SampleProcessorBase {
    public override int GetLowPassTapCount() {
        return 4;
    }

    public override int GetHighPassTapCount() {
        return 4;
    }

    public override int GetLowPassAnchor() {
        return 3;
    }

    public override int GetHighPassAnchor() {
        return 3;
    }

    public override int GetLowPassDelay() {
        return 3;
    }

    public override int GetHighPassDelay() {
        return 3;
    }

    public override int GetLowPassSupport() {
        return 4;
    }

    public override int GetHighPassSupport() {
        return 4;
    }

    public override int GetDefaultBlockSize() {
        return LayoutLevel.DefaultValue;
    }

    public override bool IsReversible() {
        return false;
    }

    public override void TransferBuffers(float[] lowData, int lowOffset, int lowCount, int lowStep, float[] highData, int highOffset, int highCount, int highStep, float[] output, int outOffset, int outStep) {
        int i, l, h;
        int n = lowCount + highCount;
        int lowIndex;
        int step2 = 2 * outStep;

        lowIndex = lowOffset;
        h = highOffset;
        i = outOffset;

        if(n > 1) {
            output[i] = lowData[lowIndex] / 0.8128931f - 0.88701373f * highData[h] / 1.2301741f;
        } else {
            output[i] = lowData[lowIndex];
        }
        lowIndex += lowStep;
        h += highStep;
        i += step2;

        /* Even indices */
        for(l = 2; l < n - 1; l += 2) {
            output[i] = lowData[lowIndex] / 0.8128931f - 0.44350687f * (highData[h - highStep] + highData[h]) / 1.2301741f;
            i += step2;
            lowIndex += lowStep;
            h += highStep;
        }

        if(n % 2 == 1 && n > 2) {
            output[i] = lowData[lowIndex] / 0.8128931f - 0.88701373f * highData[h - highStep] / 1.2301741f;
        }

        /* Odd indices */
        h = highOffset;
        i = outOffset + outStep;
        for(l = 1; l < n - 1; l += 2) {
            output[i] = highData[h] / 1.2301741f - 0.8829111f * (output[i - outStep] + output[i + outStep]);
            i += step2;
            h += highStep;
        }

        if(n % 2 == 0) {
            output[i] = highData[h] / 1.2301741f - 1.7658222f * output[i - outStep];
        }

        i = outOffset;
        if(n > 1) {
            output[i] -= -0.105960235f * output[i + outStep];
        }
        i += step2;

        for(l = 2; l < n - 1; l += 2) {
            output[i] -= -0.052980117f * (output[i - outStep] + output[i + outStep]);
            i += step2;
        }

        if(n % 2 == 1 && n > 2) {
            output[i] -= -0.105960235f * output[i - outStep];
        }

        i = outOffset + outStep;
        for(l = 1; l < n - 1; l += 2) {
            output[i] -= -1.5861343f * (output[i - outStep] + output[i + outStep]);
            i += step2;
        }
        if(n % 2 == 0) {
            output[i] -= -3.1722686f * output[i - outStep];
        }
    }

    public override void MixBuffers(float[] lowData, int lowOffset, int lowCount, int lowStep, float[] highData, int highOffset, int highCount, int highStep, float[] output, int outOffset, int outStep) {
        int i, l, h;
        int n = lowCount + highCount;
        int lowIndex;
        int step2 = 2 * outStep;

        lowIndex = lowOffset;
        h = highOffset;
        if(n != 1) {
            int half = n >> 1;

            for(l = 0; l < half; l++) {
                lowData[lowIndex] /= 0.8128931f;
                highData[h] /= 1.2301741f;

                lowIndex += lowStep;
                h += highStep;
            }

            if(n % 2 == 1) {
                highData[h] /= 1.2301741f;
            }
        } else {
            highData[highOffset] /= 2f;
        }

        lowIndex = lowOffset;
        h = highOffset;
        i = outOffset + outStep;

        for(l = 1; l < n - 1; l += 2) {
            output[i] = lowData[lowIndex] - 0.44350687f * (highData[h] + highData[h + highStep]);
            i += step2;
            lowIndex += lowStep;
            h += highStep;
        }

        if(n % 2 == 0 && n > 1) {
            output[i] = lowData[lowIndex] - 0.88701373f * highData[h];
        }

        h = highOffset;
        i = outOffset;
        if(n > 1) {
            output[i] = highData[h] - 1.7658222f * output[i + outStep];
        } else {
            output[i] = highData[h];
        }
        i += step2;
        h += highStep;

        for(l = 2; l < n - 1; l += 2) {
            output[i] = highData[h] - 0.8829111f * (output[i - outStep] + output[i + outStep]);
            i += step2;
            h += highStep;
        }

        if(n % 2 == 1 && n > 1) {
            output[i] = highData[h] - 1.7658222f * output[i - outStep];
        }

        i = outOffset + outStep;
        for(l = 1; l < n - 1; l += 2) {
            output[i] -= -0.052980117f * (output[i - outStep] + output[i + outStep]);
            i += step2;
        }

        if(n % 2 == 0 && n > 1) {
            output[i] -= -0.105960235f * output[i - outStep];
        }

        i = outOffset;
        if(n > 1) {
            output[i] -= -3.1722686f * output[i + outStep];
        }
        i += step2;

        for(l = 2; l < n - 1; l += 2) {
            output[i] -= -1.5861343f * (output[i - outStep] + output[i + outStep]);
            i += step2;
        }

        if(n % 2 == 1 && n > 1) {
            output[i] -= -3.1722686f * output[i - outStep];
        }
    }

    public override bool IsSupportedRegion(int lowCount, int highCount, int start) {
        if((start % 2) == 0) {
            if(lowCount < 2 || highCount < 1) {
                return false;
            }
        } else {
            if(lowCount < 2 || highCount < 2) {
                return false;
            }
        }
        return true;
    }

    public override string ToString() {
        return StringResolver.Decode(-75931591);
    }
}
