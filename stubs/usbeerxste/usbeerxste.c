/*
 * usbeerxste.c - stand-in for the logic-analyser pod's native library (usbeerxste.dll).
 *
 * No pod is attached here: the samples come from a capture file named by the environment
 * variable POD_SAMPLE_FILE (format in usbeerxste.h). This file holds the capture readers
 * (LoggedData, SampleData, FindNextEdge); rx.c holds the pod's control entry points.
 */
#include "usbeerxste.h"

#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <ctype.h>

static char *loaded_name;        /* POD_SAMPLE_FILE as it was at the last load */
static uint32_t *samples;
static int64_t sample_count = -1;

/* Reads the capture file into samples; returns the count or -1. */
static int64_t load_file(const char *name)
{
    FILE *f = fopen(name, "r");
    if (!f)
        return -1;
    uint32_t *buf = NULL;
    int64_t n = 0, cap = 0, line_no = 0;
    char line[256];
    while (fgets(line, sizeof line, f)) {
        line_no++;
        char *p = line;
        while (isspace((unsigned char)*p))
            p++;
        if (*p == '\0' || *p == '#')
            continue;
        int hex = p[0] == '0' && (p[1] == 'x' || p[1] == 'X');
        char *end;
        unsigned long long v = strtoull(hex ? p + 2 : p, &end, hex ? 16 : 10);
        while (isspace((unsigned char)*end))
            end++;
        if (end == (hex ? p + 2 : p) || *end != '\0' || v > 0xFFFFFFFFull) {
            fprintf(stderr, "usbeerxste stand-in: %s line %lld is not a sample word\n", name, (long long)line_no);
            free(buf);
            fclose(f);
            return -1;
        }
        if (n == cap) {
            cap = cap ? cap * 2 : 1024;
            uint32_t *grown = realloc(buf, (size_t)cap * sizeof *buf);
            if (!grown) {
                free(buf);
                fclose(f);
                return -1;
            }
            buf = grown;
        }
        buf[n++] = (uint32_t)v;
    }
    fclose(f);
    free(samples);
    samples = buf;
    return n;
}

int64_t pod_sample_count(void)
{
    const char *name = getenv("POD_SAMPLE_FILE");
    if (!name || !*name) {
        free(loaded_name);
        loaded_name = NULL;
        free(samples);
        samples = NULL;
        return sample_count = -1;
    }
    if (loaded_name && strcmp(loaded_name, name) == 0)
        return sample_count;
    free(loaded_name);
    loaded_name = strdup(name);
    sample_count = load_file(name);
    if (sample_count < 0) {
        free(samples);
        samples = NULL;
    }
    return sample_count;
}

uint32_t pod_sample(int64_t index)
{
    if (index < 0 || index >= pod_sample_count())
        return 0;
    return samples[index];
}

int32_t LoggedData(int64_t index)
{
    return (int32_t)pod_sample(index);
}

uint32_t SampleData(int64_t index)
{
    return pod_sample(index);
}

int64_t FindNextEdge(int64_t start, uint32_t mask, uint32_t direction)
{
    int64_t n = pod_sample_count();
    if (start < 0 || start >= n)
        return -1;
    uint32_t level = samples[start] & mask;
    if (direction == 0) {
        for (int64_t i = start - 1; i >= 0; i--)
            if ((samples[i] & mask) != level)
                return i;
    } else {
        for (int64_t i = start + 1; i < n; i++)
            if ((samples[i] & mask) != level)
                return i;
    }
    return -1;
}
