/*
 * Compresses and decompresses byte arrays in one stream layout that both LZF2 and LZF share. A
 * control byte below a threshold starts a run of literal bytes, and the decoder adds one to it to
 * get the run length. Any other control byte starts a back reference: its upper bits hold a
 * length, with an escape value that means one more length byte follows, and its lower bits plus
 * one following byte hold the offset. Compress finds repeats through a hash table of recent input
 * positions and returns the bytes written, or a fixed early-exit result when output space would
 * run out. The two classes differ in where the table lives and how the hash shift is set.
 */
using System;
namespace Lzf
{
    public sealed class LZF2
    {
        /// <summary>
        /// Only inputLength bytes are scanned and only outputLength bytes of output are used,
        /// whatever the array sizes are.
        /// </summary>
        public int Compress(byte[] input, int inputLength, byte[] output,
          int outputLength)
        {
            // These locals set the table size, the literal run that forces a flush, the largest
            // accepted offset and the cap on match length. Decompress must read the same layout,
            // so changing them changes the stream format.
            uint hashLog = (uint)bz.asi(3);
            uint hashSize = (uint)bz.asi(4);
            uint maxLiteral = (uint)bz.asi(5);
            uint maxFarOff = (uint)bz.asi(6);
            uint maxLength = (uint)bz.asi(7);

            // For each hash slot, holds the latest input position that hashed there. It is a fresh
            // array on each call, so separate calls share nothing.
            long[] htab = new long[hashSize];

            Array.Clear(htab, bz.asi(2), (int)hashSize);

            long hslot;
            uint iidx = (uint)bz.asi(2), oidx = (uint)bz.asi(2);
            // Seeds the rolling value with two input bytes. Each step then shifts one more byte
            // in, so the value describes the bytes starting at iidx.
            uint hval = (uint)(input[iidx] << bz.asi(8) | input[iidx + bz.asi(1)]); // FIRST
            long reference;
            // hlen counts literal bytes already read but not yet written. They lie just before
            // iidx until a literal run is flushed.
            uint hlen = (uint)bz.asi(2);

            while (true)
            {
                // Near the end of the input too few bytes remain to hash, so the rest take the
                // literal path until iidx reaches inputLength.
                if (iidx < inputLength - bz.asi(9))
                {
                    hval = (hval << bz.asi(8)) | input[iidx + bz.asi(9)]; // NEXT
                    // Mixes the value with a shifted copy of itself, shifts the result right and
                    // masks it with hashSize - 1. An AND with hashSize - 1 can't exceed it, so the
                    // slot indexes htab.
                    hslot = ((hval ^ (hval << bz.asi(10))) >> (bz.asi(11) - (int)hashLog - (int)hval * bz.asi(10) & bz.asi(12))) & (hashSize - bz.asi(1));
                    // Reads the previous position for this slot, then stores the current one. Only
                    // the newest position per slot is kept, and collisions simply overwrite.
                    reference = htab[hslot];
                    htab[hslot] = iidx;

                    // Distance back to the candidate, less the same constant that Decompress
                    // subtracts again when it rebuilds the reference.
                    long off = iidx - reference - bz.asi(1);
                    // Hash collisions are weeded out here: a candidate counts only if it lies
                    // within maxFarOff, enough input remains, and three compared bytes agree.
                    if (off < maxFarOff && iidx + bz.asi(13) < inputLength
                      && reference > bz.asi(2)
                      && input[reference] == input[iidx]
                      && input[reference + bz.asi(1)]
                        == input[iidx + bz.asi(1)]
                      && input[reference + bz.asi(9)]
                        == input[iidx + bz.asi(9)])
                    {
                        uint len = (uint)bz.asi(9);
                        // Caps the match by both the input left and maxLength, which keeps the
                        // extension loop's reads below inputLength.
                        uint maxlen = (uint)inputLength - iidx - len;
                        maxlen = maxlen > maxLength ? maxLength : maxlen;
                        // Checks room for the pending literals, their control byte and the
                        // reference bytes before anything is written. On failure the partial
                        // output is abandoned.
                        if (oidx + hlen + bz.asi(1) + bz.asi(0) >= outputLength)
                            return bz.asi(2);

                        // Extends the match while the bytes agree. It stops at the first mismatch
                        // or at maxlen.
                        do
                        {
                            len++;
                        }
                        while (len < maxlen
                          && input[reference + len]
                              == input[iidx + len]);

                        // Pending literals are flushed before the reference so that the decoder
                        // rebuilds bytes in input order.
                        if (hlen != 0)
                        {
                            output[oidx++] = (byte)(hlen - bz.asi(1));
                            // Negating hlen as uint and casting back to int gives -hlen. The loop
                            // therefore copies input[iidx - hlen] through input[iidx - 1] and
                            // stops when hlen wraps to zero, which leaves it reset for the next
                            // run.
                            hlen = (uint)-hlen;
                            do
                            {
                                output[oidx++] = input[iidx + (int)hlen];
                            }
                            while (++hlen != 0);
                        }

                        // len started at this same amount, so it now counts only the bytes the
                        // extension loop added.
                        len -= (uint)bz.asi(9);
                        iidx++;
                        // A short length sits in the control byte next to the high part of off. A
                        // longer one stores the escape value there and puts the remainder in an
                        // extra byte, which Decompress adds back.
                        if (len < bz.asi(14))
                        {
                            output[oidx++] = (byte)((off >> bz.asi(8))
                              + (len << bz.asi(10)));
                        }
                        else
                        {
                            output[oidx++] = (byte)((off >> bz.asi(8))
                              + bz.asi(15));
                            output[oidx++] = (byte)(len - bz.asi(14));
                        }
                        // Low byte of off. The decoder subtracts it from its reference position.
                        output[oidx++] = (byte)off;
                        //We must undo increment because of htab update.
                        iidx += len - (uint)bz.asi(1);
                        // The rolling value is rebuilt at the new position, because bytes skipped
                        // by the match were never shifted in. The two positions at the end of the
                        // match are then recorded, so later data can refer back to them.
                        hval = (uint)(input[iidx] << bz.asi(8) | input[iidx + bz.asi(1)]); //FIRST
                        hval = (hval << bz.asi(8)) | input[iidx + bz.asi(9)];
                        htab[((hval ^ (hval << bz.asi(10))) >> (bz.asi(11) - (int)hashLog - (int)hval * bz.asi(10) & bz.asi(12))) & hashSize - bz.asi(1)] = iidx;
                        iidx++;
                        hval = (hval << bz.asi(8)) | input[iidx + bz.asi(9)];
                        htab[((hval ^ (hval << bz.asi(10))) >> (bz.asi(11) - (int)hashLog - (int)hval * bz.asi(10) & bz.asi(12))) & hashSize - bz.asi(1)] = iidx;
                        iidx++;
                        continue;
                    }
                }
                else if (iidx == inputLength)
                    break;

                //one more literal byte we must copy
                hlen++;
                iidx++;
                // A pending run that reaches maxLiteral is written at once, so its length still
                // fits in a control byte.
                if (hlen == maxLiteral)
                {
                    if (oidx + bz.asi(1) + maxLiteral >= outputLength)
                        return bz.asi(2);

                    output[oidx++] = (byte)(maxLiteral - bz.asi(1));
                    hlen = (uint)-hlen;
                    do
                    {
                        output[oidx++] = input[iidx + (int)hlen];
                    }
                    while (++hlen != 0);
                }
            }

            // Once the input is used up, any literals still pending are flushed as a last run,
            // after their own space check.
            if (hlen != bz.asi(2))
            {
                if (oidx + bz.asi(1) + hlen >= outputLength)
                    return bz.asi(2);

                output[oidx++] = (byte)(hlen - bz.asi(1));
                hlen = (uint)-hlen;
                do
                {
                    output[oidx++] = input[iidx + (int)hlen];
                }
                while (++hlen != bz.asi(2));
            }

            // oidx is the compressed length. Output bytes past it are left untouched.
            return (int)oidx;
        }

        /// <summary>
        /// Returns the decompressed length, or the early-exit result when a copy would pass
        /// outputLength or a reference falls before the output start.
        /// </summary>
        public int Decompress(byte[] input, int inputLength, byte[] output,
          int outputLength)
        {
            uint iidx = (uint)bz.asi(2), oidx = (uint)bz.asi(2);
            do
            {
                uint ctrl = input[iidx++];
                if (ctrl < bz.asi(5))
                {
                    // literal run
                    ctrl++;
                    if (oidx + ctrl > outputLength)
                        return bz.asi(2);
                    do
                    {
                        output[oidx++] = input[iidx++];
                    }
                    while (--ctrl != bz.asi(2));
                }
                else
                {
                    // back reference
                    uint len = ctrl >> bz.asi(10);
                    // Rebuilds the source position from the offset bits in ctrl and the byte that
                    // follows, undoing the compressor's off calculation.
                    int reference = (int)oidx
                      - ((int)(ctrl & bz.asi(12)) << bz.asi(8)) - bz.asi(1);

                    if (len == bz.asi(14))
                        len += input[iidx++];

                    reference -= input[iidx++];

                    // Room for the whole copy is checked before any byte is written.
                    if (oidx + len + bz.asi(9) > outputLength)
                        return bz.asi(2);
                    if (reference < bz.asi(2))
                        return bz.asi(2);

                    // Copies from output itself one byte at a time, so a reference that overlaps
                    // the bytes being written repeats a pattern. A reference just behind oidx, for
                    // example, repeats a single byte.
                    output[oidx++] = output[reference++];
                    output[oidx++] = output[reference++];
                    do
                    {
                        output[oidx++] = output[reference++];
                    }
                    while (--len != bz.asi(2));
                }
            }
            while (iidx < inputLength);

            return (int)oidx;
        }
    }

    ///<summary>
    /// A high-performance, portable data compression library.
    ///</summary>
    public sealed class LZF
    {
        private const uint hashlog = 14u;
        private const uint hashSize = 16384u;

        /// <summary>
        /// One table serves every Compress call on this instance, so calls on the same instance
        /// share it.
        /// </summary>
        private readonly long[] htab = new long[bz.asi(4)];
        private const uint maxlit = 32u;
        private const uint maxoff = 8192u;

        private const uint maxRef = 264u;

        /// <summary>
        /// Same layout and return rules as LZF2.Compress, except that the table is the instance
        /// field and the hash shift and mask are fixed expressions.
        /// </summary>
        public int Compress(byte[] input, int inputLength,
          byte[] output, int outputLength)
        {
            // Clears the shared table so that positions from an earlier call can't become match
            // candidates for this input.
            Array.Clear(htab, bz.asi(2), bz.asi(4));

            long hslot;
            uint iidx = (uint)bz.asi(2), oidx = (uint)bz.asi(2);
            uint hval = (uint)(input[iidx] << bz.asi(8) | input[iidx + bz.asi(1)]);
            long reference;

            uint hlen = (uint)bz.asi(2);

            while (true)
            {
                if (iidx < inputLength - bz.asi(9))
                {
                    hval = (hval << bz.asi(8) | input[iidx + bz.asi(9)]); // FRST
                    // Same mixing as LZF2, with a fixed shift and a fixed mask.
                    hslot = ((hval ^ (hval << bz.asi(10))) >> (bz.asi(16) - (int)hval * bz.asi(10) & bz.asi(12))) & bz.asi(17);

                    reference = htab[hslot]; // Slot
                    htab[hslot] = iidx; // ENTR

                    long off;
                    // Same match test as LZF2, with the offset limit written inline.
                    if ((off = iidx - reference - bz.asi(1)) < bz.asi(6) && iidx + bz.asi(13) < inputLength
                      && reference > bz.asi(2)
                      && input[reference] == input[iidx]
                      && input[reference + bz.asi(1)]
                          == input[iidx + bz.asi(1)]
                      && input[reference + bz.asi(9)]
                          == input[iidx + bz.asi(9)])
                    {
                        uint len = (uint)bz.asi(9);
                        uint maxlen = (uint)inputLength - iidx - len;
                        maxlen = maxlen > (uint)bz.asi(7) ? (uint)bz.asi(7) : maxlen;

                        // Space check before the match is emitted, as in LZF2.
                        if (oidx + hlen + bz.asi(1) + bz.asi(0) >= outputLength)
                            return bz.asi(2);

                        do
                        {
                            len++;
                        }
                        while (len < maxlen
                          && input[reference + len]
                              == input[iidx + len]);

                        // Flushes the pending literals in input order, using the same
                        // negated-counter copy as LZF2.
                        if (hlen != 0)
                        {
                            output[oidx++] = (byte)(hlen - bz.asi(1));
                            hlen = (uint)-hlen;
                            do
                            {
                                output[oidx++] = input[iidx + (int)hlen];
                            }
                            while (++hlen != 0);
                        }

                        // len now counts only the bytes the extension loop added.
                        len -= (uint)bz.asi(9);
                        iidx++;

                        if (len < bz.asi(14))
                        {
                            output[oidx++] = (byte)((off >> bz.asi(8))
                              + (len << bz.asi(10)));
                        }
                        else
                        {
                            output[oidx++] = (byte)((off >> bz.asi(8))
                              + bz.asi(15));
                            output[oidx++] = (byte)(len - bz.asi(14));
                        }
                        output[oidx++] = (byte)off;
                        // Moves to the end of the match, then re-seeds the hash and records the
                        // last two positions.
                        iidx += len - (uint)bz.asi(1);
                        hval = (uint)(input[iidx] << bz.asi(8) | input[iidx + bz.asi(1)]); // FRST
                        hval = (hval << bz.asi(8)) | input[iidx + bz.asi(9)]; // NEXT
                        htab[((hval ^ (hval << bz.asi(10))) >> (bz.asi(16) - (int)hval * bz.asi(10) & bz.asi(12))) & bz.asi(17)] = iidx; // IDX
                        iidx++;

                        hval = (hval << bz.asi(8)) | input[iidx + bz.asi(9)];// NEXT
                        htab[((hval ^ (hval << bz.asi(10))) >> (bz.asi(16) - (int)hval * bz.asi(10) & bz.asi(12))) & bz.asi(17)] = iidx; // IDX
                        iidx++;
                        continue;
                    }
                }
                else if (iidx == inputLength)
                    break;

                //one more literal byte we must copy
                hlen++;
                iidx++;

                // A pending run at the literal limit is written at once, with a fixed control
                // byte.
                if (hlen == bz.asi(5))
                {
                    if (oidx + bz.asi(1) + bz.asi(5) >= outputLength)
                        return bz.asi(2);

                    output[oidx++] = (byte)bz.asi(12);
                    hlen = (uint)-hlen;
                    do
                    {
                        output[oidx++] = input[iidx + (int)hlen];
                    }
                    while (++hlen != bz.asi(2));
                }
            }

            // Flushes whatever literals remain once the input is used up.
            if (hlen != bz.asi(2))
            {
                if (oidx + bz.asi(1) + hlen >= outputLength)
                    return bz.asi(2);

                output[oidx++] = (byte)(hlen - bz.asi(1));
                hlen = (uint)-hlen;
                do
                {
                    output[oidx++] = input[iidx + (int)hlen];
                }
                while (++hlen != bz.asi(2));
            }

            return (int)oidx;
        }

        /// <summary>
        /// Decomperss a byte-array to an another byte-array
        /// </summary>
        public int Decompress(byte[] input, int inputLength,
          byte[] output, int outputLength)
        {
            // Walks the control bytes exactly as LZF2.Decompress does.
            uint iidx = (uint)bz.asi(2), oidx = (uint)bz.asi(2);
            do
            {
                uint ctrl = input[iidx++];
                if (ctrl < bz.asi(5))
                {
                    ctrl++;
                    if (oidx + ctrl > outputLength)
                        return bz.asi(2);

                    do
                    {
                        output[oidx++] = input[iidx++];
                    }
                    while (--ctrl != bz.asi(2));
                }
                else
                {
                    uint len = ctrl >> bz.asi(10);
                    // Rebuilds the source position from the offset bits in ctrl, less the constant
                    // the compressor subtracted.
                    int reference
                      = (int)oidx - ((int)(ctrl & bz.asi(12)) << bz.asi(8)) - bz.asi(1);

                    // The escape value means the next byte is added to the length.
                    if (len == bz.asi(14))
                        len += input[iidx++];

                    reference -= input[iidx++];

                    if (oidx + len + bz.asi(9) > outputLength)
                        return bz.asi(2);
                    // A reference before the output start makes the call return early.
                    if (reference < bz.asi(2))
                        return bz.asi(2);

                    // Copies forward from output itself, so overlapping references repeat a
                    // pattern.
                    output[oidx++] = output[reference++];
                    output[oidx++] = output[reference++];

                    do
                    {
                        output[oidx++] = output[reference++];
                    }
                    while (--len != bz.asi(2));
                }
            }
            while (iidx < inputLength);

            return (int)oidx;
        }
    }
}
