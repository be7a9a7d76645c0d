/*
 * Checks EnumHelpers.GetEnumObjectByKey. Names match regardless of case, and an unknown or empty
 * key yields the enum's zero member, Sunday for DayOfWeek.
 */
using System;
using Xunit;

namespace VelveRel.Tests
{
    public class EnumHelpersTests
    {
        [Fact]
        public void KeyParsesIgnoringCaseAndUnknownFallsBackToZeroMember()
        {
            Assert.Equal(DayOfWeek.Friday, EnumHelpers.GetEnumObjectByKey<DayOfWeek>("fRIDAY"));
            Assert.Equal(DayOfWeek.Sunday, EnumHelpers.GetEnumObjectByKey<DayOfWeek>("NoSuchDay"));
            Assert.Equal(DayOfWeek.Sunday, EnumHelpers.GetEnumObjectByKey<DayOfWeek>(""));
        }
    }
}
