/*
 * Two linear congruential generators over 32-bit unsigned state, with arithmetic wrapping modulo
 * 2^32. In each, Next computes the following value without changing state, while NextNum stores it
 * as the new seed; PokePRNG can also step backward.
 */
using System;

namespace DPPtHGSS
{
    public class PokePRNG
    {
        private UInt32 m_seed;

        public PokePRNG()
        {
            m_seed = 0;
        }

        public PokePRNG(UInt32 _SEED)
        {
            m_seed = _SEED;
        }

        public UInt32 Seed
        {
            get
            {
                return m_seed;
            }
            set
            {
                m_seed = value;
            }
        }

        /// <summary>
        /// Steps back one state, so Previous after NextNum returns the earlier seed.
        /// </summary>
        public UInt32 Previous()
        {
            //PokePRNG algorithm in reverse
            return (0xEEB9EB65 * m_seed) + 0xA3561A1;
        }

        public UInt32 PreviousNum()
        {
            m_seed = Previous();
            return m_seed;
        }

        public UInt32 Next()
        {
            //PokePRNG algorithm
            return (0x41C64E6D * m_seed) + 0x6073;
        }
        public UInt32 NextNum()
        {
            m_seed = Next();
            return m_seed;
        }

    }


    public class GTS_PRNG
    {
        private UInt32 m_seed;

        public GTS_PRNG()
        {
            m_seed = 0;
        }

        public GTS_PRNG(UInt32 _SEED)
        {
            // Repeats the low 16 bits in the high half, e.g. 0x1234 becomes 0x12341234; the Seed
            // setter skips this.
            m_seed = _SEED | (_SEED << 16);
        }

        public UInt32 Seed
        {
            get
            {
                return m_seed;
            }
            set
            {
                m_seed = value;
            }
        }

        public UInt32 Next()
        {
            //GTS PRNG Algorithm
            return ((m_seed * 0x45) + 0x1111) & 0x7FFFFFFF;
        }

        public UInt32 NextNum()
        {
            m_seed = Next();
            // Returns bits 16 to 23 of the new state, a value from 0 to 255.
            return (m_seed >> 16) & 0xFF;
        }
    }
}
