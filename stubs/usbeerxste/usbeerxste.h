/*
 * usbeerxste.h - stand-in for the logic-analyser pod's native library (usbeerxste.dll).
 *
 * The real library talks to the pod over USB and can't be had here. This stand-in
 * serves its samples from a capture file instead, so the code that reads a capture
 * (001's decoder, 003's Decode.vb, 002's example) can run.
 *
 * Capture file: named by the environment variable POD_SAMPLE_FILE.
 * Format: plain text, one sample word per line, in decimal (e.g. 5) or hex with a
 * 0x prefix (e.g. 0x1F). Blank lines and lines starting with # are ignored.
 * Line n (counting only sample lines, from 0) is the sample at index n; each word
 * holds the digital channels as bits (bit 0 = channel 0, ...).
 *
 * The library's entry points have C++ mangled names (e.g. ?LoggedData@@YGJ_J@Z);
 * Mono maps them to the plain C names below through <dllmap>/<dllentry> in the
 * .dll.config / .exe.config file beside the assembly that declares them.
 */
#ifndef USBEERXSTE_H
#define USBEERXSTE_H

#include <stdint.h>

/* Loads the file named by POD_SAMPLE_FILE on first call (and again if the variable
   changes); -1 when no file is named or it can't be read. */
int64_t pod_sample_count(void);

/* The sample word at index; 0 outside the capture. */
uint32_t pod_sample(int64_t index);

/* ?LoggedData@@YGJ_J@Z : the sample word at index. */
int32_t LoggedData(int64_t index);

/* ?SampleData@@YGK_J@Z : the sample word at index. */
uint32_t SampleData(int64_t index);

/* ?FindNextEdge@@YG_J_JKK@Z : direction 1 forward, 0 backward. Returns the first
   index after (or before) start whose masked value differs from the masked value
   at start; negative when there is none. */
int64_t FindNextEdge(int64_t start, uint32_t mask, uint32_t direction);

#endif
