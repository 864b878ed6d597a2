/*
 * Unit tests pin exact generator outputs: one PokePRNG step forward and back restores the seed,
 * and GTS_PRNG stores a transformed seed before yielding keystream values.
 */
using DPPtHGSS;
using Xunit;

namespace DPPtHGSS.Tests
{
    public class PokePRNGTests
    {
        [Fact]
        public void PreviousUndoesNext()
        {
            var prng = new PokePRNG(0x12345678);
            Assert.Equal(0x0B71C18Bu, prng.NextNum());
            // After one NextNum, Previous, PreviousNum and Seed all report the starting value.
            Assert.Equal(0x12345678u, prng.Previous());
            Assert.Equal(0x12345678u, prng.PreviousNum());
            Assert.Equal(0x12345678u, prng.Seed);
        }

        [Fact]
        public void GtsKeystreamStartsFromTheMixedSeed()
        {
            var prng = new GTS_PRNG(0x00011234);
            // Seed holds 0x12351234, not the constructor argument 0x00011234.
            Assert.Equal(0x12351234u, prng.Seed);
            Assert.Equal(new uint[] { 0x4D, 0x04, 0x22 }, new[] { prng.NextNum(), prng.NextNum(), prng.NextNum() });
        }
    }
}
