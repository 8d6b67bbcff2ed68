/*
 * rx.c - stand-in for the pod control entry points of usbeerxste.dll that 002's example
 * (USBeeRXToolbuilderExampleVisualBasic.cs) declares: init, outputs, generators, counters,
 * threshold, triggers and capture. No pod is attached: the pod is "there" while
 * POD_SAMPLE_FILE names a readable sample file (usbeerxste.h), and its inputs are that file.
 *
 * - Sample word: bits 0-15 digital channels, bits 16-23 analog CH1 counts, bits 24-31 CH2.
 * - The output register that SetSignalsRX drives is looped back: GetSignalsRX reads the
 *   digital channels (bits 0-15) and the T (bit 16) and C (bit 17) lines from it, and the
 *   analog channels from the first sample of the file.
 * - The file holds the inputs at FILE_RATE samples a second: edge counts (channels 0-3) and
 *   frequencies (channels 4-7, rising edges a second) are counted over the whole file.
 * - A capture takes the file's samples (at most the buffer size) in two halves, one for
 *   each CaptureStatusRX poll; it triggers once it has reached the X digital edge set by
 *   SetTriggersRX, or the trigger position (percent of the buffer) when none is set, and
 *   runs until it is full and triggered.
 * Every entry returns 1 when done, 0 when there is no pod.
 */
#include "usbeerxste.h"

#include <stdlib.h>
#include <string.h>

#define FILE_RATE 1000000

static uint32_t outputs;
static float threshold;
static uint32_t analog_rate, pwm_rate[16], digital_rate;
static uint8_t analog_wave[256], pwm_duty[16], digital_setup[7];
static uint8_t *digital_wave;
static uint32_t digital_count;
static int counting;
static uint32_t counts[4], freqs[4];
static uint32_t edge_trigger, edge_channel, edge_rising;
static int64_t capture_size, filled, trigger_at;
static int running, triggered;

static uint32_t pod(void)
{
    return pod_sample_count() >= 0;
}

uint32_t InitializeRX(void)
{
    return pod();
}

uint32_t SetSignalsRX(uint32_t mask, uint32_t value)
{
    outputs = (outputs & ~mask) | (value & mask);
    return pod();
}

uint32_t GetSignalsRX(uint8_t *digital0to7, uint8_t *digital8toF, uint8_t *analog1, uint8_t *analog2, uint8_t *CandT)
{
    uint32_t s = pod_sample(0);
    *digital0to7 = outputs & 0xFF;
    *digital8toF = (outputs >> 8) & 0xFF;
    *analog1 = (s >> 16) & 0xFF;
    *analog2 = (s >> 24) & 0xFF;
    *CandT = (outputs >> 16) & 3;
    return pod();
}

uint32_t GenerateAnalogWaveformRX(uint32_t SamplesPerSecond, uint8_t SamplesPerCycle, uint8_t *samples)
{
    analog_rate = SamplesPerSecond;
    memcpy(analog_wave, samples, SamplesPerCycle);
    return pod();
}

uint32_t GeneratePWMWaveformRX(uint8_t channel, uint32_t samplespersecond, uint8_t dutycycle)
{
    if (channel >= 16)
        return 0;
    pwm_rate[channel] = samplespersecond;
    pwm_duty[channel] = dutycycle;
    return pod();
}

uint32_t LoadDigitalWaveformRX(uint32_t numberofsamples, uint8_t *samples)
{
    uint8_t *copy = malloc(numberofsamples ? numberofsamples : 1);
    if (!copy)
        return 0;
    memcpy(copy, samples, numberofsamples);
    free(digital_wave);
    digital_wave = copy;
    digital_count = numberofsamples;
    return pod();
}

uint32_t GenerateDigitalWaveformRX(uint8_t channelmask, uint8_t GenerateOn, uint8_t tloop, uint8_t waitT,
                                   uint8_t Trising, uint8_t externalclock, uint8_t Crising, uint32_t samplespersecond)
{
    uint8_t setup[7] = { channelmask, GenerateOn, tloop, waitT, Trising, externalclock, Crising };
    memcpy(digital_setup, setup, sizeof setup);
    digital_rate = samplespersecond;
    return pod();
}

uint32_t ClearCountsRX(void)
{
    memset(counts, 0, sizeof counts);
    memset(freqs, 0, sizeof freqs);
    return pod();
}

uint32_t EnableCountsRX(void)
{
    counting = 1;
    return pod();
}

uint32_t DisableCountsRX(void)
{
    counting = 0;
    return pod();
}

uint32_t GetFrequencyAndCountsRX(uint32_t *e0, uint32_t *e1, uint32_t *e2, uint32_t *e3,
                                 uint32_t *f4, uint32_t *f5, uint32_t *f6, uint32_t *f7)
{
    int64_t n = pod_sample_count();
    if (counting && n > 0) {
        uint64_t rises[4] = { 0 };
        memset(counts, 0, sizeof counts);
        for (int64_t i = 1; i < n; i++) {
            uint32_t prev = pod_sample(i - 1), now = pod_sample(i);
            for (int ch = 0; ch < 4; ch++) {
                counts[ch] += ((prev ^ now) >> ch) & 1;
                rises[ch] += (~prev & now) >> (ch + 4) & 1;
            }
        }
        for (int ch = 0; ch < 4; ch++)
            freqs[ch] = (uint32_t)(rises[ch] * FILE_RATE / (uint64_t)n);
    }
    *e0 = counts[0]; *e1 = counts[1]; *e2 = counts[2]; *e3 = counts[3];
    *f4 = freqs[0]; *f5 = freqs[1]; *f6 = freqs[2]; *f7 = freqs[3];
    return pod();
}

uint32_t SetLogicThresholdRX(float Thresh)
{
    threshold = Thresh;
    return pod();
}

/* 44 arguments, as the module passes them; the stand-in keeps the X digital edge trigger. */
uint32_t SetTriggersRX(uint32_t TrigXEnabled, uint32_t TrigYEnabled, uint32_t TrigXorYEnabled, uint32_t TrigXandYEnabled,
                       uint32_t TrigXthenYEnabled, uint32_t TrigYthenXEnabled, uint32_t TrigX_DigitalEdgeEnabled,
                       uint32_t a7, uint32_t a8, uint32_t a9, uint32_t a10, uint32_t a11, uint32_t a12, uint32_t a13,
                       uint32_t TrigX_DigitalEdgeChannel, uint32_t TrigX_DigitalEdgeRising, uint32_t a16, uint32_t a17,
                       uint32_t a18, uint32_t a19, uint32_t a20, uint32_t a21, uint32_t a22, uint32_t a23, uint32_t a24,
                       uint32_t a25, uint32_t a26, uint32_t a27, uint32_t a28, uint32_t a29, uint32_t a30, uint32_t a31,
                       uint32_t a32, uint32_t a33, uint32_t a34, uint32_t a35, uint32_t a36, uint32_t a37, uint32_t a38,
                       uint32_t a39, uint32_t a40, uint32_t a41, uint32_t a42, uint32_t a43)
{
    edge_trigger = TrigXEnabled && TrigX_DigitalEdgeEnabled;
    edge_channel = TrigX_DigitalEdgeChannel & 15;
    edge_rising = TrigX_DigitalEdgeRising;
    return pod();
}

uint32_t StartCaptureRX(uint32_t buffersize, uint8_t TriggerPosition, float SampleRate, uint32_t channelmask,
                        uint8_t ExternalClockingOn, uint8_t CompressionOn)
{
    int64_t n = pod_sample_count();
    if (n < 0)
        return 0;
    capture_size = n < buffersize ? n : buffersize;
    filled = 0;
    triggered = 0;
    running = 1;
    trigger_at = capture_size * TriggerPosition / 100;
    if (edge_trigger) {
        trigger_at = -1;
        for (int64_t i = 1; i < capture_size && trigger_at < 0; i++) {
            uint32_t prev = pod_sample(i - 1) >> edge_channel & 1, now = pod_sample(i) >> edge_channel & 1;
            if (prev != now && now == (edge_rising != 0))
                trigger_at = i;
        }
    }
    return 1;
}

uint32_t CaptureStatusRX(uint8_t *Full, uint8_t *Triggered, uint8_t *Running)
{
    if (running) {
        filled += (capture_size + 1) / 2;
        if (filled > capture_size)
            filled = capture_size;
        if (trigger_at >= 0 && filled >= trigger_at)
            triggered = 1;
        if (filled == capture_size && triggered)
            running = 0;
    }
    *Full = filled == capture_size;
    *Triggered = triggered;
    *Running = running;
    return pod();
}

uint32_t EndCaptureRX(int64_t *ActualNumberOfSamples, int64_t *TriggerPosition)
{
    running = 0;
    *ActualNumberOfSamples = filled;
    *TriggerPosition = triggered ? trigger_at : 0;
    return pod();
}
