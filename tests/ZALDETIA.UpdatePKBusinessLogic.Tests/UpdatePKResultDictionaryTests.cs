/*
 * Checks that an UpdatePKResultDictionary survives both its binary and its XML serialization. A
 * result loaded with a changes document, and one never loaded, come back under the same Guids with
 * the same text. Loading again into a dictionary that already holds those keys must throw.
 */
using System;
using Xunit;

namespace ZALDETIA.UpdatePKBusinessLogic.Tests
{
    public class UpdatePKResultDictionaryTests
    {
        [Fact]
        public void ResultsRoundTripAsBinaryAndAsXml()
        {
            Guid first = Guid.NewGuid(), second = Guid.NewGuid();
            var results = new UpdatePKResultDictionary();
            results.Add(first, new UpdatePKResult());
            results[first].LoadSerialization("<Changes><Price Type=\"2\">12.50</Price></Changes>");
            results.Add(second, new UpdatePKResult());

            var fromBinary = new UpdatePKResultDictionary();
            fromBinary.LoadBinarySerialization(results.GetBinarySerialization());
            var fromXml = new UpdatePKResultDictionary();
            fromXml.LoadSerialization(results.GetSerialization());

            // Both copies go through the same asserts, so whichever format loses data fails here.
            foreach (var loaded in new[] { fromBinary, fromXml })
            {
                Assert.Equal(2, loaded.Count);
                Assert.Equal("<Changes><Price Type=\"2\">12.50</Price></Changes>", loaded[first].GetSerialization());
                // A result that was never loaded serializes to the empty string in both formats.
                Assert.Equal(string.Empty, loaded[second].GetSerialization());
            }
            // Loading adds to what the dictionary holds: a key it already has throws.
            Assert.Throws<ArgumentException>(() => fromXml.LoadSerialization(results.GetSerialization()));
        }
    }
}
