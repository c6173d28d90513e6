/*
 * Derives a 64-bit value from this assembly's public key token, its simple name and two
 * metadata-derived integers, and caches it in a shared state object. ComputeFingerprint builds a
 * byte buffer from those inputs, mixes it into a ulong, XORs in a constant and stores the result
 * under a lock. ApplyMask turns the cached value into an 8-byte mask and XORs a byte array with it
 * in place. Both entry points do nothing unless the calling assembly is this one and a stack frame
 * three levels up belongs to it too.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;

internal static partial class AssemblyFingerprint
{
    /// <summary>
    /// Serves as both the lock object and the cache; a stored value of zero is read as "not yet
    /// computed", which its constructor sets up by calling aii(0L).
    /// </summary>
    private static AssemblyFingerprint.FingerprintState state = new AssemblyFingerprint.FingerprintState();

    /// <summary>
    /// NoInlining keeps this method as a real stack frame, so Assembly.GetCallingAssembly and the
    /// fixed frame index used by IsCallerFrameInOwnAssembly see the expected callers.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static long ComputeFingerprint()
    {
        // Callers outside this assembly, or those rejected by the stack frame check, get 0, the
        // same value that marks an empty cache.
        if (Assembly.GetCallingAssembly() != typeof(AssemblyFingerprint).Assembly || !IsTrustedCaller())
        {
            return 0L;
        }
        // The lock covers the read, the zero check and the store as one step, so concurrent first
        // calls cannot interleave the computation with the write.
        Monitor.Enter(state);
        long fingerprint;
        try
        {
            fingerprint = AssemblyFingerprint.state.aii();
            if (fingerprint == 0L)
            {
                Assembly assembly = Assembly.GetExecutingAssembly();
                List<byte> bytes = new List<byte>();
                AssemblyName assemblyName;
                // GetName can throw in some loading contexts, so the fallback parses the
                // assembly's FullName into an AssemblyName.
                try
                {
                    assemblyName = assembly.GetName();
                }
                catch
                {
                    assemblyName = new AssemblyName(assembly.FullName);
                }
                byte[] publicKeyToken = assemblyName.GetPublicKeyToken();
                // An empty token array is treated like no token at all, so an unsigned assembly
                // adds no key bytes and the buffer starts with the name.
                if (publicKeyToken != null && publicKeyToken.Length == 0)
                {
                    publicKeyToken = null;
                }
                if (publicKeyToken != null)
                {
                    bytes.AddRange(publicKeyToken);
                }
                // The simple name is added as UTF-16 bytes, two per character.
                bytes.AddRange(Encoding.Unicode.GetBytes(assemblyName.Name));
                int typeToken = GetMetadataToken(typeof(AssemblyFingerprint));
                int anchorValue = AssemblyFingerprint.ConstantsAnchor.ain();
                // Bytes of the type token and the anchor value are interleaved in a fixed order
                // rather than appended whole; changing this order or either source value changes
                // the hash.
                bytes.Add((byte)typeToken);
                bytes.Add((byte)(anchorValue >> 24));
                bytes.Add((byte)(typeToken >> 8));
                bytes.Add((byte)(anchorValue >> 8));
                bytes.Add((byte)(typeToken >> 24));
                bytes.Add((byte)(anchorValue >> 16));
                bytes.Add((byte)(typeToken >> 16));
                bytes.Add((byte)anchorValue);
                int count = bytes.Count;
                ulong hash = 0ul;
                // Each byte is added and then mixed with shift-add and shift-xor steps; ulong
                // shifts drop high bits and additions wrap. Each buffer entry is zeroed once it
                // has been used.
                for (int i = 0; i != count; i++)
                {
                    hash += bytes[i];
                    hash += hash << 20;
                    hash ^= hash >> 12;
                    bytes[i] = (byte)0;
                }
                // A final round of shift-add and shift-xor spreads the last bytes' influence
                // across all 64 bits.
                hash += hash << 6;
                hash ^= hash >> 22;
                hash += hash << 30;
                fingerprint = (Int64)hash;
                // A result that happened to be exactly zero would look like an empty cache and be
                // computed again on the next call.
                fingerprint = unchecked(fingerprint ^ -5396576926426192578L);
                state.aii(fingerprint);
            }
        }
        finally
        {
            Monitor.Exit(state);
        }
        return fingerprint;
    }

    /// <summary>
    /// Applies the mask in place; because XOR with the same mask undoes itself, calling this twice
    /// on the same array restores the original bytes. A rejected caller leaves the array unchanged.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static void ApplyMask(byte[] data)
    {
        if (Assembly.GetCallingAssembly() != typeof(AssemblyFingerprint).Assembly || !IsTrustedCaller())
        {
            return;
        }
        long fingerprint = ComputeFingerprint();
        // The mask takes the fingerprint's bytes in a fixed shuffled order: lowest byte first,
        // then bits 40, 56, 48, 32, 24, 16 and 8.
        byte[] mask = new byte[]
        {
            (byte)fingerprint,
            (byte)(fingerprint >> 40),
            (byte)(fingerprint >> 56),
            (byte)(fingerprint >> 48),
            (byte)(fingerprint >> 32),
            (byte)(fingerprint >> 24),
            (byte)(fingerprint >> 16),
            (byte)(fingerprint >> 8)
        };
        int length = data.Length;
        for (int i = 0; i != length; i++)
        {
            // Addition binds tighter than XOR, so each byte is XORed with mask[i & 7] + i and then
            // cut to 8 bits. For i = 9 and mask[1] = 0x10 the byte is XORed with 0x19.
            data[i] = (byte)((int)data[i] ^ mask[i & 7] + i);
        }
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    private static bool IsTrustedCaller()
    {
        return IsCallerFrameInOwnAssembly();
    }

    /// <summary>
    /// Frame 0 is this method, 1 is IsTrustedCaller, 2 is ComputeFingerprint or ApplyMask and 3 is
    /// whoever called that; NoInlining on all of them keeps this count correct.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    private static bool IsCallerFrameInOwnAssembly()
    {
        StackTrace trace = new StackTrace();
        StackFrame frame = trace.GetFrame(3);
        MethodBase method = (frame == null) ? null : frame.GetMethod();
        Type declaringType = (method == null) ? null : method.DeclaringType;
        // Fails when the stack is too shallow to have a frame 3, when that frame has no declaring
        // type, when it is declared on RuntimeMethodHandle, or when it belongs to another
        // assembly.
        return declaringType != typeof(RuntimeMethodHandle) && declaringType != null && declaringType.Assembly == typeof(AssemblyFingerprint).Assembly;
    }

    private static int GetMetadataToken(Type type)
    {
        return type.MetadataToken;
    }

    private sealed partial class FingerprintState
    {
        private int aig;

        private int aih;

        internal FingerprintState()
        {
            this.aii(0L);
        }
    }

    private sealed class TokenSeedHolder
    {
        public TokenSeedHolder()
        {
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static int ComputeTypeToken()
        {
            // Combines the metadata tokens of four nested types, one XORed with a constant, and
            // the result of SeedSourceAnchor.air() through the cv helper methods; adding, removing
            // or reordering nested types changes those tokens and so the result.
            return AssemblyFingerprint.cv.aik(AssemblyFingerprint.GetMetadataToken(typeof(AssemblyFingerprint.TokenSeedHolder)), AssemblyFingerprint.cv.aim(AssemblyFingerprint.cv.ail(AssemblyFingerprint.GetMetadataToken(typeof(AssemblyFingerprint.SeedSourceAnchor)), AssemblyFingerprint.GetMetadataToken(typeof(AssemblyFingerprint.ConstantsAnchor))), AssemblyFingerprint.cv.aim(AssemblyFingerprint.GetMetadataToken(typeof(AssemblyFingerprint.ExpressionAnchor)) ^ -108858704, AssemblyFingerprint.SeedSourceAnchor.air())));
        }
    }

    private sealed partial class ConstantsAnchor
    {
        public ConstantsAnchor()
        {
        }
    }

    private sealed class SpareAnchorA
    {
        public SpareAnchorA()
        {
        }
    }

    private sealed class ExpressionAnchor
    {
        public ExpressionAnchor()
        {
        }
    }

    private sealed class SpareAnchorB
    {
        public SpareAnchorB()
        {
        }
    }

    private sealed partial class SeedSourceAnchor
    {
        public SeedSourceAnchor()
        {
        }
    }
}
